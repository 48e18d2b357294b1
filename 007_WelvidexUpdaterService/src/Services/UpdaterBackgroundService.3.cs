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
        var operationKey = $"{"install"}_{product.ProductName}_{product.Version}";

        try
        {
            // Notify GUI: update is starting
            NotifyTrayIconAsync(operationKey, new TrayIconOperation
            {
                ProductId = product.ProductName,
                Version = updateInfo.Version,
                Status = TrayIconStatus.Downloading,
                Progress = 0
            }, isStart: true);

            var progressReporter = new Progress<DownloadProgress>(p =>
            {
                _progressTracker.UpdateDownloadState(product.ProductName, product.Version, p.ProgressPercentage);

                NotifyTrayIconAsync(operationKey, new TrayIconOperation
                    {
                        ProductId = product.ProductName,
                        Version = updateInfo.Version,
                        Status = TrayIconStatus.Downloading,
                        Progress = p.ProgressPercentage,
                        SpeedMbPerSec = p.SpeedMbPerSec,
                        Message = p.StatusMessage
                    }, isStart: false);
                });

            var result = await _downloadManager.CheckAndDownloadUpdatesAsync(
                updateInfo,
                product.Version,
                product.UserName,
                progressReporter
            );

            if (!result.Success)
            {
                if (result.Status != UpdateStatus.NoUpdatesAvailable)
                {
                    _logger.LogError("Update failed for {ProductName}: {Message}", product.ProductName, result.Message);
                    await _registryManager.SetLastUpdateFailureAsync(
                        product.ProductName,
                        product.Version,
                        DateTimeOffset.UtcNow);
                }
            }
            else
            {
                // Update succeeded, reset the failure time
                await _registryManager.SetLastUpdateFailureAsync(
                    product.ProductName,
                    product.Version,
                    DateTimeOffset.MinValue);

                await CheckAndCleanUpBackupsAsync(product.ProductName);
            }

            _progressTracker.RemoveDownloadState(product.ProductName, product.Version);

            NotifyTrayIconRemoveAsync(operationKey);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Error processing updates for {ProductName}", product.ProductName);

            // Set last error time for telemetry even on exception
            await _registryManager.SetLastUpdateFailureAsync(
                product.ProductName,
                product.Version,
                DateTimeOffset.UtcNow);

            _progressTracker.RemoveDownloadState(product.ProductName, product.Version);
            NotifyTrayIconRemoveAsync(operationKey);
        }
    }
}
