namespace Welvidex.Updater.Service.Services.Downloads;

using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;

interface IUpdateDownloadManager
{
    /// <summary>
    /// Downloads the update asynchronously, verifies it's existence and returns the downloaded file path.
    /// </summary>
    /// <param name="updateInfo"></param>
    /// <param name="progress"></param>
    /// <param name="currentVersion"></param>
    /// <param name="updateStrategy"></param>
    /// <returns>Path to the downloaded file.</returns>
    Task<UpdateResult> DownloadUpdateAsync(
        UpdateInfo updateInfo, 
        FullVersion currentVersion, 
        UpdateStrategy updateStrategy, 
        IProgress<DownloadProgress>? progress = null);

    /// <summary>
    /// Returns false when the download cannot be prepared, so callers should not start a transfer
    /// then.
    /// </summary>
    Task<bool> PrepareForDownloadAsync(string productName, PartialVersion version, FullVersion targetVersion);

    /// <summary>
    /// Fetches the download path for the update if downloaded.
    /// </summary>
    Task<string?> GetDownloadedUpdatePathAsync(string productName, PartialVersion version);

    /// <summary>
    /// Removes the downloaded update file and cleans up updates folder.
    /// </summary>
    Task CleanupDownloadsAsync(string productName, PartialVersion version);

    /// <summary>
    /// Checks if the partially downloaded file's size matches the expected size.
    /// </summary>
    /// <param name="stateInfo"></param>
    /// <returns></returns>
    Task<bool> VerifyDownloadIntegrityAsync(DownloadStateInfo stateInfo);

    /// <summary>
    /// Cancels every download in progress, not just those of one product.
    /// </summary>
    Task CancelAllActiveDownloadsAsync();

    /// <summary>
    /// Turns a stored download state back into an available update instead of deleting it.
    /// </summary>
    Task ConvertToAvailableUpdateAsync(DownloadStateInfo state);
    /// <summary>
    /// Removes both the download state and its file, unlike the conversion above.
    /// </summary>
    Task RemoveDownloadCompletelyAsync(DownloadStateInfo state);
}
