namespace Welvidex.Updater.Core.Models;

public partial record FullVersion : PartialVersion, IComparable<FullVersion>
{
	private readonly int _build;

	public FullVersion() : this(0, 0, 0, 0)
	{
	}

	[System.Text.Json.Serialization.JsonConstructor]
	public FullVersion(int Major, int Minor, int Patch, int Build) : base(Major, Minor, Patch)
	{
		if (Build < 0)
		{
			throw new ArgumentException("Build must be greater than or equal to zero", nameof(Build));
		}
		this._build = Build;
	}
	protected override Type EqualityContract => typeof(FullVersion);
	public int Build => this._build;
	internal static FullVersion Empty { get; } = new FullVersion(0, 0, 0, 0);
	public FullVersion(PartialVersion partialVersion, int build)
		: this(partialVersion.Major, partialVersion.Minor, partialVersion.Patch, build)
	{
	}

	public static FullVersion Parse(string version, string build)
	{
		if (string.IsNullOrWhiteSpace(build))
		{
			throw new ArgumentException("Build cannot be null or whitespace", nameof(build));
		}

		if (!int.TryParse(build, out var buildNumber))
		{
			throw new ArgumentException($"Build '{build}' is not in correct format", nameof(build));
		}

		return Parse(version, buildNumber);
	}

	public static FullVersion Parse(string version, int build)
	{
		return new FullVersion(PartialVersion.Parse(version), build);
	}

	/// <summary>
	/// Parses a full version string in the format "Major.Minor.Patch.Build"
	/// </summary>
	/// <param name="fullVersionString">Version string in format "Major.Minor.Patch.Build"</param>
	/// <returns>FullVersion instance</returns>
	/// <exception cref="ArgumentException">Thrown when the string format is invalid</exception>
	public static FullVersion ParseFull(string fullVersionString)
	{
		if (string.IsNullOrWhiteSpace(fullVersionString))
		{
			throw new ArgumentException("Version string cannot be null or whitespace", nameof(fullVersionString));
		}

		var parts = fullVersionString.Split('.');
		if (parts.Length != 4)
		{
			throw new ArgumentException($"Version string '{fullVersionString}' must contain exactly 4 parts separated by dots", nameof(fullVersionString));
		}

		if (!int.TryParse(parts[0], out var major))
		{
			throw new ArgumentException($"Major version '{parts[0]}' in '{fullVersionString}' is not a valid integer", nameof(fullVersionString));
		}

		if (!int.TryParse(parts[1], out var minor))
		{
			throw new ArgumentException($"Minor version '{parts[1]}' in '{fullVersionString}' is not a valid integer", nameof(fullVersionString));
		}

		if (!int.TryParse(parts[2], out var patch))
		{
			throw new ArgumentException($"Patch version '{parts[2]}' in '{fullVersionString}' is not a valid integer", nameof(fullVersionString));
		}

		if (!int.TryParse(parts[3], out var build))
		{
			throw new ArgumentException($"Build version '{parts[3]}' in '{fullVersionString}' is not a valid integer", nameof(fullVersionString));
		}

		return new FullVersion(major, minor, patch, build);
	}

	/// <summary>
	/// Attempts to parse a version string together with a separate build string
	/// </summary>
	/// <param name="version">Version string</param>
	/// <param name="build">Build number string</param>
	/// <param name="result">The parsed version if successful</param>
	/// <returns>True if parsing succeeded, false otherwise</returns>
	public static bool TryParse(string version, string build, out FullVersion result)
	{
		try
		{
			result = Parse(version, build);
			return true;
		}
		catch
		{
			result = Empty;
			return false;
		}
	}

	/// <summary>
	/// Attempts to parse a full version string in the format "Major.Minor.Patch.Build"
	/// </summary>
	/// <param name="fullVersionString">Version string in format "Major.Minor.Patch.Build"</param>
	/// <param name="result">The parsed version if successful</param>
	/// <returns>True if parsing succeeded, false otherwise</returns>
	public static bool TryParseFull(string fullVersionString, out FullVersion result)
	{
		try
		{
			result = ParseFull(fullVersionString);
			return true;
		}
		catch
		{
			result = Empty;
			return false;
		}
	}

	public override bool IsValid()
	{
		// Check if all version parts are non-negative and build is positive
		if (this.Major < 0 || this.Minor < 0 || this.Patch < 0 || this._build <= 0)
		{
			return false;
		}

		// At least one version part should be greater than zero for a meaningful version
		var hasSignificantVersion = this.Major > 0 || this.Minor > 0 || this.Patch > 0 || this._build > 0;
		return hasSignificantVersion;
	}

	public override string ToString(string? format, IFormatProvider? formatProvider)
	{
		// Handle standard format: Major.Minor.Patch.Build
		var trimmedFormat = format?.Trim();
		if (string.IsNullOrEmpty(trimmedFormat) || trimmedFormat == "F")
		{
			return $"{this.Major}.{this.Minor}.{this.Patch}.{this._build}";
		}

		// Fall back to base implementation for other formats
		return base.ToString(format, formatProvider);
	}

	protected override bool PrintMembers(System.Text.StringBuilder builder)
	{
		if (base.PrintMembers(builder))
		{
			builder.Append(", ");
		}

		builder.Append($"Build = {_build}");
		return true;
	}

	public override int GetHashCode()
	{
		return (base.GetHashCode() * -1521134295) + EqualityComparer<int>.Default.GetHashCode(_build);
	}

	public virtual bool Equals(FullVersion? other)
	{
		return (object)this == other ||
		       (base.Equals(other) &&
		        EqualityComparer<int>.Default.Equals(_build, other._build));
	}

	protected FullVersion(FullVersion original) : base(original)
	{
		_build = original._build;
	}
	public void Deconstruct(out int Major, out int Minor, out int Revision, out int Build)
	{
		Major = this.Major;
		Minor = this.Minor;
		Revision = this.Patch;
		Build = this._build;
	}
}
