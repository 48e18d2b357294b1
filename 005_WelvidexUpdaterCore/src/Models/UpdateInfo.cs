namespace Welvidex.Updater.Core.Models;

/// <summary>
/// An update offered for a product: the version and the package to download.
/// </summary>
internal class UpdateInfo
{
	public string ProductName { get; set; } = string.Empty;
	public FullVersion Version { get; set; } = FullVersion.Empty;
	public long FileSize { get; set; }
	public DateTimeOffset ReleaseDate { get; set; }
	public string DownloadURL { get; set; } = string.Empty;
	public string DownloadURLShaChecksum { get; set; } = string.Empty;
}
