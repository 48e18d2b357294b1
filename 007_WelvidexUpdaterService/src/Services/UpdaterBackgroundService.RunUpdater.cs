/*
 * Downloads and installs one update for a registered product while keeping the tray GUI and a
 * progress tracker informed. A tray operation is registered before the download, refreshed from
 * each progress report, and removed once the download ends. The outcome is recorded in the
 * registry as a last-failed-check time: the current time on failure, or DateTimeOffset.MinValue on
 * success. A success is followed by a cleanup of obsolete registrations.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Exceptions;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui;
using Welvidex.Updater.Gui.Interfaces;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Background service that runs the updater on a schedule
/// </summary>
internal partial class UpdaterBackgroundService : BackgroundService, Welvidex.Updater.Core.Interfaces.IUpdaterService
{
    /// <summary>
    /// Runs the updater asynchronously.
    /// </summary>
    /// <param name="product">The product registration information.</param>
    /// <param name="updateInfo">The update to download and install.</param>
    /// <returns>Task</returns>
    private async Task RunUpdaterAsync(ProductRegistration product, UpdateInfo updateInfo)
    {
        // The key uses the installed product.Version, not the target version, and the same key
        // adds, refreshes and removes the tray entry; a product named App at version 1.0 gives the
        // prefix followed by _App_1.0.
        var operationKey = $"{OperationKeyPrefix_Install}_{product.Name}_{product.Version}";

        try
        {
            // Notify GUI: update is starting
            AddOrUpdateOperation(operationKey, new TrayIconOperation
            {
                ProductName = product.Name,
                TargetVersion = updateInfo.Version,
                Status = TrayIconStatus.Downloading,
                Progress = 0
            }, forceUpdate: true);

            // Each reported DownloadProgress updates both the tracker and the tray entry under the
            // same key; these refreshes pass forceUpdate false, while the opening notification
            // passes true.
            var progressReporter = new Progress<DownloadProgress>(p =>
            {
                _progressTracker.UpdateProgress(product.Name, product.Version, p.ProgressPercentage);

                AddOrUpdateOperation(operationKey, new TrayIconOperation
                    {
                        ProductName = product.Name,
                        TargetVersion = updateInfo.Version,
                        Status = TrayIconStatus.Downloading,
                        Progress = p.ProgressPercentage,
                        DownloadSpeed = p.DownloadSpeed,
                        EtaSeconds = p.EstimatedTimeRemainingSeconds
                    }, forceUpdate: false);
                });

            var result = await _downloadManager.DownloadUpdateAsync(
                updateInfo,
                product.Version,
                product.UpdateStrategy,
                progressReporter
            );

            if (!result.Success)
            {
                // An UpToDate result counts as unsuccessful but is neither logged nor recorded as
                // a failure, so its last-failed-check time stays as it was.
                if (result.Status != UpdateStatus.UpToDate)
                {
                    _logger.LogError("Update failed for {ProductName}: {Message}", product.Name, result.Message);
                    await _registryManager.UpdateLastFailedCheckAsync(
                        product.Name,
                        product.Version,
                        DateTimeOffset.UtcNow);
                }
            }
            else
            {
                // Update succeeded, reset the failure time
                await _registryManager.UpdateLastFailedCheckAsync(
                    product.Name,
                    product.Version,
                    DateTimeOffset.MinValue);

                // Obsolete registrations are cleaned only after a successful download.
                await _cleanupService.CleanupObsoleteRegistrationsAsync();
            }

            // Both the success and failure paths clear the tracker entry and the tray operation
            // here.
            _progressTracker.RemoveProgress(product.Name, product.Version);

            RemoveOperation(operationKey);
        }
        catch (Exception ex)
        {
            // An exception skips the cleanup above, so this block records the failure time and
            // clears the tracker and tray entries itself.
            _logger.LogError(ex, "Error processing updates for {ProductName}", product.Name);

            // Set last error time for telemetry even on exception
            await _registryManager.UpdateLastFailedCheckAsync(
                product.Name,
                product.Version,
                DateTimeOffset.UtcNow);

            _progressTracker.RemoveProgress(product.Name, product.Version);
            RemoveOperation(operationKey);
        }
    }
}
