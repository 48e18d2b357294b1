/*
 * Orders FullVersion values by major, minor and patch first, using the PartialVersion comparison,
 * then by build number. The four relational operators all route through this CompareTo.
 */
namespace Welvidex.Updater.Core.Models;

public partial record FullVersion
{
	public int CompareTo(FullVersion? other)
	{
		// Any version sorts after null.
		if (other is null)
		{
			return 1;
		}

		// First compare major, minor, and patch
		var baseComparison = this.CompareTo((PartialVersion)other);
		if (baseComparison != 0)
		{
			return baseComparison;
		}

		// Then compare build
		return this.Build.CompareTo(other.Build);
	}

	/// <summary>
	/// A null right operand makes the left side count as greater.
	/// </summary>
	public static bool operator <(FullVersion left, FullVersion right) => left.CompareTo(right) < 0;
	public static bool operator >(FullVersion left, FullVersion right) => left.CompareTo(right) > 0;
	public static bool operator <=(FullVersion left, FullVersion right) => left.CompareTo(right) <= 0;
	public static bool operator >=(FullVersion left, FullVersion right) => left.CompareTo(right) >= 0;
}
