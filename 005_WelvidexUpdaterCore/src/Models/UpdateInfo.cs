namespace Welvidex.Updater.Core.Models;

using Enums;

/// <summary>
/// An update offered for a product: the version and the package to download.
/// </summary>
internal class UpdateInfo
{
	public string ProductName { get; set; } = string.Empty;
	public FullVersion CurrentVersion { get; set; } = FullVersion.Empty;
	public FullVersion Version { get; set; } = FullVersion.Empty;
	public UpdateCheckResult CheckResult { get; set; }
	public CompatibilityInfo? CompatibilityInfo { get; set; }
	public string? PackageName { get; set; }
	public long FileSize { get; set; }
	public DateTimeOffset ReleaseDate { get; set; }
	public string DownloadURL { get; set; } = string.Empty;
	public string DownloadURLShaChecksum { get; set; } = string.Empty;
}

/// <summary>
/// Installed products not yet ready for the offered version.
/// </summary>
internal class CompatibilityInfo
{
	public List<string> NotReady { get; set; } = [];
}
