using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Gui.Services;
using Welvidex.Updater.Service.Configuration;
using Welvidex.Updater.Service.Data;
using System;
using System.IO;
using System.IO.Pipes;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text.Json;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Options;

namespace Welvidex.Updater.Service.Services
{
    /// <summary>
    /// Background service that monitors for updates and manages the update process
    /// </summary>
    internal partial class UpdaterBackgroundService : BackgroundService, IUpdaterService
    {
        /// <summary>
        /// Checks a single product for available updates
        /// Returns null when the user has chosen to skip updates for the product
        /// </summary>
        private async Task<bool?> CheckProductForUpdatesAsync(ProductRegistration product)
        {
            try
            {
                // First, clean up the registry (remove products with missing installation folders)
                if (await _cleanupService.CleanupFromRegistryAsync(product))
                {
                    _logger.LogInformation("Cleanup of product {ProductShortName} {ProductVersion} has been made",
                        product.ProductShortName, product.InstallProductVersion);
                    await _cleanupService.GetProductsWithPostUpdateAsync();

                    return false;
                }

                // Check if we should skip this product based on user preferences
                if (await _skipPreferenceManager.CleanupSkipPreferencesForProductAsync(product.ProductShortName))
                {
                    _logger.LogInformation("Skipping update for {ProductShortName} - user has set preference to not show clients",
                        product.ProductShortName);
                    return null;
                }

                // Check if update is available
                var updateInfo = await GetUpdateInfoAsync(
                    product.ProductShortName,
                    product.InstallProductVersion,
                    product.ProductName);

                if (updateInfo == null)
                {
                    // No update available, clean up download state
                    await _registryManager.CleanupDownloadRegistryAsync(product.ProductShortName, product.InstallProductVersion, CancellationToken.None);
                    return false;
                }

                if (!updateInfo.IsUpdateAvailable)
                {
                    var downloadState = await _downloadStateManager.GetDownloadStateAsync(product.ProductShortName, product.InstallProductVersion);
                    if (downloadState != null)
                    {
                        _logger.LogInformation("Download completed successfully for {ProductShortName} {ProductVersion}. File available at: {FilePath}",
                            product.ProductShortName, downloadState.TargetVersion, downloadState.TempFilePath);

                        await _downloadManager.CheckProductAsync(product.ProductShortName, product.InstallProductVersion);
                    }

                    await MarkCheckSucceededAsync(product);
                    return false;
                }

                // Check user preferences for this specific version
                if (await _skipPreferenceManager.ShouldSkipUpdateAsync(
                    product.ProductShortName,
                    product.InstallProductVersion,
                    updateInfo.TargetVersion))
                {
                    _logger.LogInformation("Skipping update for {ProductShortName} - user has set preference to not show clients",
                        product.ProductShortName);
                    await MarkCheckSucceededAsync(product);
                    return false;
                }

                if (!await _downloadManager.ResetForRetryAsync(product.ProductShortName, product.InstallProductVersion, updateInfo.TargetVersion))
                {
                    await MarkCheckSucceededAsync(product);
                    return true;
                }

                // Check if this is a manual update policy that requires user action
                ManualUpdatePolicyMode manualUpdatePolicyMode = _policyProvider.GetManualUpdatePolicyMode();
                if (manualUpdatePolicyMode == ManualUpdatePolicyMode.LogOnly)
                {
                    _logger.LogInformation("Manual update policy log-only mode for {ProductShortName}: {TargetVersion} - logging only, no user action required", 
                        product.ProductShortName, updateInfo.TargetVersion);
                    
                    var logOnlyCleanupState = new DownloadStateInfo(updateInfo, product.InstallProductVersion, string.Empty);
                    logOnlyCleanupState.UpdateStatus(DownloadState.Null);
                    await _downloadStateManager.SaveDownloadStateAsync(logOnlyCleanupState);

                    await MarkCheckSucceededAsync(product);
                    return true;
                }
                else
                {
                    _logger.LogInformation("Starting automatic download for {ProductShortName} {ProductVersion}", 
                        product.ProductShortName, product.InstallProductVersion);
                }

                // Start background download
                _ = Task.Run(() => StartBackgroundDownloadAsync(product, updateInfo));

                await MarkCheckSucceededAsync(product);
                return true;
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Error checking product {ProductShortName}",
                    product.ProductShortName);
                
                // Clean up download state since we can't proceed with update processing
                await _registryManager.CleanupDownloadRegistryAsync(product.ProductShortName, product.InstallProductVersion, CancellationToken.None);
                
                return false;
            }
        }
    }
}
