namespace Welvidex.Updater.Core.Utilities;

using System.Reflection;

using Models;
using Enums;

internal static class VersionHelper
{
	/// <summary>
	/// Gets the full version (Major.Minor.Patch.Build) of the calling assembly.
	/// </summary>
	/// <returns>The full version string, or "0.0.0.0" if the version cannot be determined</returns>
	public static string GetCallingAssemblyFileVersion()
	{
		return GetAssemblyFileVersion(Assembly.GetCallingAssembly());
	}

	/// <summary>
	/// Gets the full version (Major.Minor.Patch.Build) from an assembly's file version attribute.
	/// </summary>
	/// <param name="assembly">The assembly to get the version from</param>
	/// <returns>The full file version string, or "0.0.0.0" if the version cannot be determined</returns>
	public static string GetAssemblyFileVersion(Assembly assembly)
	{
		// Try to get file version from assembly attributes (full version including build)
		var fileVersionAttribute = assembly.GetCustomAttribute<AssemblyFileVersionAttribute>();
		if (!string.IsNullOrEmpty(fileVersionAttribute?.Version))
		{
			return Version.Parse(fileVersionAttribute.Version).ToString() ?? "0.0.0.0";
		}

		return "0.0.0.0";
	}

	/// <summary>
	/// Checks if two versions are compatible based on the major version pattern.
	/// </summary>
	public static bool MatchesMajorVersion(string version, string majorVersionPattern)
	{
		if (string.IsNullOrWhiteSpace(version) || string.IsNullOrWhiteSpace(majorVersionPattern))
		{
			return false;
		}

		// Check if the versions match the major pattern
		return version.StartsWith(majorVersionPattern, StringComparison.OrdinalIgnoreCase);
	}

	/// <summary>
	/// Checks if an update version is compatible with the current version based on the update strategy.
	/// </summary>
	/// <param name="currentVersion">The current version of the client</param>
	/// <param name="updateVersion">The version of the update</param>
	/// <param name="updateStrategy">The update strategy strategy to determine compatibility</param>
	/// <returns>True if the update is compatible, false otherwise</returns>
	public static bool IsUpdateCompatible(FullVersion currentVersion, FullVersion updateVersion, UpdateStrategy updateStrategy)
	{
		return updateStrategy switch
		{
			UpdateStrategy.Major =>
				// Allow updates with same major version but higher minor/patch/build
				updateVersion.Major == currentVersion.Major && currentVersion < updateVersion,
			UpdateStrategy.MajorMinor =>
				// For same major and minor version: allow higher patch/build
				updateVersion.Major == currentVersion.Major &&
				updateVersion.Minor == currentVersion.Minor &&
				currentVersion < updateVersion,
			UpdateStrategy.MajorMinorPatch =>
				// For same major, minor, and patch version: allow higher build only
				updateVersion.Major == currentVersion.Major &&
				updateVersion.Minor == currentVersion.Minor &&
				updateVersion.Patch == currentVersion.Patch &&
				currentVersion < updateVersion,
			UpdateStrategy.Latest =>
				// Allow any update that is greater than current version
				currentVersion < updateVersion,
			_ => false
		};
	}

	public static FullVersion GetFullVersionFromAssembly(Assembly assembly)
	{
		var version = assembly.GetName().Version ?? new Version(1, 0, 0, 0);
		return new FullVersion(version.Major, version.Minor, version.Build, version.Revision);
	}
}
