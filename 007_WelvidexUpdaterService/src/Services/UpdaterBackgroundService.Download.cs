using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Service.Services.Downloads;

namespace Welvidex.Updater.Service.Services;

internal partial class UpdaterBackgroundService
{
    /// <summary>
    /// Downloads a product's update through the download manager, showing its progress in the tray, and returns the
    /// product's pending update as it then stands. Without the web API's answer at hand, it asks for it first.
    /// </summary>
    private async Task<PendingDownload> DownloadUpdateAsync(string productName, FullVersion currentVersion, FullVersion targetVersion,
        UpdateInfo? updateInfo = null)
    {
        var registration = (await _registryManager.GetRegisteredProductsAsync())
            .FirstOrDefault(r => r.Name == productName && r.Version == currentVersion);
        var strategy = registration?.UpdateStrategy ?? UpdateStrategy.Major;
        updateInfo ??= await CheckForUpdatesAsync(productName, currentVersion, strategy);

        var downloadKey = $"{OperationKeyPrefix_Download}_{productName}";
        var progress = new Progress<DownloadProgress>(p =>
            AddOrUpdateOperation(downloadKey, TrayIconOperation.ForDownloading(productName, targetVersion, p.ProgressPercentage,
                p.DownloadSpeed, p.EstimatedTimeRemainingSeconds)));

        var result = await _downloadManager.DownloadUpdateAsync(updateInfo, currentVersion, strategy, progress);
        RemoveOperation(downloadKey);

        var pending = await _downloadStateManager.GetPendingDownloadAsync(productName);
        return pending ?? new PendingDownload(productName, currentVersion, targetVersion,
            result.Success ? PendingUpdateStatus.ReadyToInstall : PendingUpdateStatus.Failed,
            result.FilePath, DateTimeOffset.UtcNow, result.Message);
    }
}
