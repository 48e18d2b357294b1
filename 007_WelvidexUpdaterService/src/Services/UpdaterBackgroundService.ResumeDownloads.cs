using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Security.Cryptography;
using System.Threading.Tasks;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Service.Configuration;
using Welvidex.Updater.Service.Interfaces;
using Welvidex.Updater.Gui.Interfaces;
using System.Security.AccessControl;
using System.Security.Principal;
using Welvidex.Updater.Core.Enums;

namespace Welvidex.Updater.Service.Services
{
    /// <summary>
    /// Core service that manages automatic updates for Welvidex.Updater.Service.
    /// 
    /// Responsibilities:
    /// - Checks for updates via WebApiClient
    /// - Resumes interrupted downloads via DownloadManager
    /// - Logs all update activity and errors
    /// </summary>
    internal partial class UpdaterBackgroundService : BackgroundService, IUpdaterService
    {
        private async Task ResumeDownloads()
        {
            try
            {
                var registrations = await _registryManager.GetRegisteredProductsAsync();

                foreach (var product in registrations)
                {
                    var info = await _downloadStateManager.GetDownloadStateAsync(
                        product.Name, 
                        product.Version);

                    if (info != null && info.State == DownloadState.Pending)
                    {
                        if (await _downloadManager.PrepareForDownloadAsync(info.ProductName, info.CurrentVersion, info.TargetVersion))
                        {
                            _logger.LogInformation("Auto-resumed download for {ProductName} v{ProductVersion}", product.Name, product.Version);
                            _ = Task.Run(async () => { await CheckAndDownloadUpdateForProductAsync(product); });
                        }
                        else
                        {
                            _logger.LogWarning("Failed to auto-resume download for {ProductName} v{ProductVersion}, already downloaded or corrupted. Starting a new download.", product.Name, product.Version);
                            await _downloadManager.RemoveDownloadCompletelyAsync(info);
                            _ = Task.Run(async () => { await _registryManager.UpdateLastCheckedAsync(product.Name, product.Version, DateTimeOffset.MinValue); await CheckAndDownloadUpdateForProductAsync(product); });
                        }
                    }
                    else if (info != null && (info.State == DownloadState.Failed || info.State == DownloadState.Downloading))
                    {
                        _logger.LogWarning("Resuming interrupted download for {ProductName} v{ProductVersion}", product.Name, product.Version);

                        await _downloadManager.RemoveDownloadCompletelyAsync(info);
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Failed to start downloads at startup");
            }
        }

        private async Task<UpdateInfo?> CheckForUpdateAsync(string productName, FullVersion currentVersion, UpdateStrategy updateStrategy)
        {
            try
            {
                _logger.LogInformation("Checking updates for {0} at version {1} (UpdateStrategy={2})", productName, currentVersion, updateStrategy);

                var httpClient = _httpClientFactory.CreateClient(WebApiClientOptions.HttpClientServerName);
                var webapi = new WebApiClientService(_loggerFactory.CreateLogger<WebApiClientService>(), httpClient, StringTranslatorCs);

                var result = await webapi.CheckForUpdatesAsync(productName, currentVersion, updateStrategy);

                if (result.IsFailure)
                {
                    _logger.LogWarning("No update found for {0}: {1}", productName, result.Error.Message);
                    return null;
                }

                var updateInfo = result.Value;
                if (updateInfo.CheckResult == UpdateCheckResult.UpdateAvailable)
                {
                    _logger.LogInformation("Update found for {0}: {1}", productName, updateInfo.Version);
                }
                else
                {
                    _logger.LogInformation("No update newer than current version for {0}", productName);
                }
                return updateInfo;
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Update check failed for {0}", productName);
                return null;
            }
        }

#if UBS_DUPLICATE_MEMBER // CheckUpdatesForRegistrationsAsync: the copy in UpdaterBackgroundService.cs is built (fullest); this one stays out of the build
        /// <summary>
        /// Runs the update check for every registration that is due, or for all of them when forced.
        /// A failure for one product does not stop the checks for the others.
        /// </summary>
        private async Task CheckUpdatesForRegistrationsAsync(IEnumerable<ProductRegistration> registrations, bool forceCheck)
        {
            foreach (var registration in registrations)
            {
                if (!forceCheck && !await IsUpdateCheckDueAsync(registration))
                {
                    continue;
                }

                try
                {
                    await CheckProductForUpdateAsync(registration);
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "Update check failed for {ProductName}", registration.ProductName);
                }
            }
        }
#endif

#if UBS_DUPLICATE_MEMBER // CleanupObsoleteOperationsAsync: the copy in UpdaterBackgroundService.cs is built (fullest); this one stays out of the build
        /// <summary>
        /// Resets the download state of active operations that never made progress
        /// and removes them from the active operations.
        /// </summary>
        private async Task CleanupObsoleteOperationsAsync()
        {
            try
            {
                var obsoleteOperations = new List<(string Key, string ProductName, PartialVersion Version)>();
                lock (_operationsLock)
                {
                    foreach (var entry in _activeOperations)
                    {
                        var operation = entry.Value;
                        if (operation.Status == TrayIconStatus.Downloading)
                        {
                            if (operation.Progress == 0
                                && operation.StartedAt < _serviceStartTime
                                && TryParseOperationKey(entry.Key, out string operationType, out string productName, out PartialVersion version)
                                && operationType != "Install")
                            {
                                int? progress = _progressTracker.GetProgress(productName, version);
                                if (!progress.HasValue)
                                {
                                    obsoleteOperations.Add((entry.Key, productName, version));
                                }
                            }
                        }
                    }
                }

                foreach (var (key, productName, version) in obsoleteOperations)
                {
                    _logger.LogInformation("Resetting obsolete operation for {ProductName} v{ProductVersion}", productName, version);
                    await _downloadStateManager.SetDownloadStateAsync(productName, version, DownloadState.None, null);
                    RemoveActiveOperation(key);
                }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Error while cleaning up obsolete operations");
            }
        }
#endif
    }
}
