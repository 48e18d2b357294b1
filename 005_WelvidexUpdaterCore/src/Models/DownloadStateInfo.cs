/*
 * Records everything needed to track one pending update download: the product, the version moving
 * from and to, the file's size, path, source URL and expected checksum, plus state, timestamps and
 * an optional error. FromUpdateInfo is the factory that builds a fresh record from an UpdateInfo.
 * The caller supplies the installed version and the local file path, and the record starts in the
 * Pending state.
 */
namespace Welvidex.Updater.Core.Models;

using Enums;

internal class DownloadStateInfo
{
	public string ProductName { get; set; } = string.Empty;
	public FullVersion CurrentVersion { get; set; } = FullVersion.Empty;
	public FullVersion TargetVersion { get; set; } = FullVersion.Empty;
	public DownloadState State { get; set; }
	public long FileSize { get; set; }
	public DateTimeOffset ReleaseDate { get; set; }
	public string FilePath { get; set; } = string.Empty;
	public string ExpectedChecksum { get; set; } = string.Empty;
	public DateTimeOffset CreatedAt { get; set; } = DateTimeOffset.UtcNow;
	public DateTimeOffset UpdatedAt { get; set; } = DateTimeOffset.UtcNow;
	public string? ErrorMessage { get; set; }
	public string DownloadUrl { get; set; } = string.Empty;

	/// <summary>
	/// CreatedAt and UpdatedAt are set again here, and ErrorMessage stays null until something
	/// records a failure.
	/// </summary>
	public static DownloadStateInfo FromUpdateInfo(UpdateInfo updateInfo, FullVersion currentVersion, string filePath)
	{
		return new DownloadStateInfo
		{
			ProductName = updateInfo.ProductName,
			CurrentVersion = currentVersion,
			TargetVersion = updateInfo.Version,
			FileSize = updateInfo.FileSize,
			ReleaseDate = updateInfo.ReleaseDate,
			FilePath = filePath,
			ExpectedChecksum = updateInfo.DownloadURLShaChecksum,
			DownloadUrl = updateInfo.DownloadURL,
			State = DownloadState.Pending,
			CreatedAt = DateTimeOffset.UtcNow,
			UpdatedAt = DateTimeOffset.UtcNow
		};
	}
}
