namespace Welvidex.Updater.Core.Models;

using System.Text.Json.Serialization;

/// <summary>
/// Three-part version (Major.Minor.Patch); FullVersion adds the build number.
/// On the wire it reads and writes as {"major":1,"minor":2,"patch":3}.
/// </summary>
public record PartialVersion : IComparable<PartialVersion>, IFormattable
{
	public PartialVersion() : this(0, 0, 0)
	{
	}

	[JsonConstructor]
	public PartialVersion(int Major, int Minor, int Patch)
	{
		if (Major < 0 || Minor < 0 || Patch < 0)
		{
			throw new ArgumentException("Version parts must be greater than or equal to zero");
		}

		this.Major = Major;
		this.Minor = Minor;
		this.Patch = Patch;
	}

	public int Major { get; }
	public int Minor { get; }
	public int Patch { get; }

	internal static PartialVersion Empty { get; } = new PartialVersion(0, 0, 0);

	/// <summary>
	/// Parses a version string in the format "Major.Minor.Patch"
	/// </summary>
	/// <exception cref="ArgumentException">Thrown when the string format is invalid</exception>
	public static PartialVersion Parse(string version)
	{
		if (string.IsNullOrWhiteSpace(version))
		{
			throw new ArgumentException("Version string cannot be null or whitespace", nameof(version));
		}

		var parts = version.Split('.');
		if (parts.Length != 3)
		{
			throw new ArgumentException($"Version string '{version}' must contain exactly 3 parts separated by dots", nameof(version));
		}

		if (!int.TryParse(parts[0], out var major) || !int.TryParse(parts[1], out var minor) || !int.TryParse(parts[2], out var patch))
		{
			throw new ArgumentException($"Version string '{version}' must contain only integers", nameof(version));
		}

		return new PartialVersion(major, minor, patch);
	}

	public static bool TryParse(string version, out PartialVersion result)
	{
		try
		{
			result = Parse(version);
			return true;
		}
		catch
		{
			result = Empty;
			return false;
		}
	}

	public virtual bool IsValid()
	{
		return this.Major >= 0 && this.Minor >= 0 && this.Patch >= 0 && (this.Major > 0 || this.Minor > 0 || this.Patch > 0);
	}

	/// <summary>
	/// A client version the service can talk to: a real Major.Minor.Patch, whatever the build.
	/// </summary>
	internal bool IsCompatible()
	{
		return this.Major > 0 || this.Minor > 0 || this.Patch > 0;
	}

	public int CompareTo(PartialVersion? other)
	{
		if (other is null)
		{
			return 1;
		}

		var major = this.Major.CompareTo(other.Major);
		if (major != 0)
		{
			return major;
		}

		var minor = this.Minor.CompareTo(other.Minor);
		return minor != 0 ? minor : this.Patch.CompareTo(other.Patch);
	}

	public virtual string ToString(string? format, IFormatProvider? formatProvider)
	{
		var trimmedFormat = format?.Trim();
		if (string.IsNullOrEmpty(trimmedFormat) || trimmedFormat == "P")
		{
			return $"{this.Major}.{this.Minor}.{this.Patch}";
		}

		throw new FormatException($"The '{format}' format string is not supported.");
	}
}
