namespace Welvidex.Updater.Service.Utilities;

internal static class CommonUtils
{
	/// <summary>
	/// An installed file's path in one spelling: full, with the platform's separators and no trailing separator.
	/// </summary>
	public static string NormalizeInstallerPath(string? path) =>
		string.IsNullOrWhiteSpace(path)
			? string.Empty
			: Path.TrimEndingDirectorySeparator(Path.GetFullPath(path));

	/// <summary>
	/// True when both texts are equal (case-insensitive), a missing text counting as empty.
	/// </summary>
	public static bool EqualsOrDefault(string? left, string? right) =>
		string.Equals(left ?? string.Empty, right ?? string.Empty, StringComparison.OrdinalIgnoreCase);
}
