/*
 * Decides what happens for one registered product during an update pass, using the cleanup,
 * skip-preference, download, download-state and policy services held by this partial class. The
 * steps run in a fixed order: drop an obsolete registration, honour a never-update preference,
 * query for an update, then either record the outcome or move toward a download. Under the
 * view-only policy the update is only recorded as pending; otherwise a background download is
 * started. The result is true when an update was found and not skipped, null only for the
 * never-update preference, and false for every other path, including errors.
 */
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
            // Any exception from the steps below is caught at the end, so a failure for one
            // product returns false instead of escaping to the caller.
            try
            {
                // First, clean up the registry (remove products with missing installation folders)
                if (await _cleanupService.IsRegistrationObsoleteAsync(product))
                {
                    _logger.LogInformation("Cleanup of product {ProductShortName} {ProductVersion} has been made",
                        product.Name, product.Version);
                    await _cleanupService.CleanupObsoleteRegistrationsAsync();

                    // False is returned here, before any update query, so an obsolete product is
                    // never checked further in this pass.
                    return false;
                }

                // Check if we should skip this product based on user preferences
                if (await _skipPreferenceManager.HasNeverForProductPreferenceAsync(product.Name))
                {
                    _logger.LogInformation("Skipping update for {ProductShortName} - user has set preference to not show clients",
                        product.Name);
                    // Null is returned without calling MarkCheckSucceededAsync, so this path
                    // records no successful check, unlike the version-specific skip further down.
                    return null;
                }

                // Check if update is available
                var updateInfo = await CheckForUpdatesAsync(
                    product.Name,
                    product.Version,
                    product.UpdateStrategy);

                // A null result means no update, so any downloads kept for this product and
                // version are discarded.
                if (updateInfo == null)
                {
                    // No update available, clean up download state
                    await _downloadManager.CleanupDownloadsAsync(product.Name, product.Version);
                    return false;
                }

                // Any result other than UpdateAvailable ends the check here as a success, after an
                // existing download state, if one is found, has had its integrity verified.
                if (updateInfo.CheckResult != UpdateCheckResult.UpdateAvailable)
                {
                    var downloadState = await _downloadStateManager.GetDownloadStateAsync(product.Name, product.Version);
                    if (downloadState != null)
                    {
                        _logger.LogInformation("Download completed successfully for {ProductShortName} {ProductVersion}. File available at: {FilePath}",
                            product.Name, downloadState.TargetVersion, downloadState.FilePath);

                        await _downloadManager.VerifyDownloadIntegrityAsync(downloadState);
                    }

                    await MarkCheckSucceededAsync(product);
                    return false;
                }

                // Check user preferences for this specific version
                if (await _skipPreferenceManager.ShouldSkipUpdateAsync(
                    product.Name,
                    product.Version,
                    updateInfo.Version))
                {
                    _logger.LogInformation("Skipping update for {ProductShortName} - user has set preference to not show clients",
                        product.Name);
                    await MarkCheckSucceededAsync(product);
                    return false;
                }

                // A version skipped by the user has already returned, so preparation is only
                // attempted for an update that will be offered.
                if (!await _downloadManager.PrepareForDownloadAsync(product.Name, product.Version, updateInfo.Version))
                {
                    await MarkCheckSucceededAsync(product);
                    // If preparation fails, no download is started, yet the check is still
                    // recorded as a success and true is returned.
                    return true;
                }

                // Check if this is a manual update policy that requires user action
                ManualUpdatePolicyMode manualUpdatePolicyMode = _policyProvider.GetCurrentPolicy();
                // View-only mode records the update but starts no download.
                if (manualUpdatePolicyMode == ManualUpdatePolicyMode.ViewOnly)
                {
                    _logger.LogInformation("Manual update policy log-only mode for {ProductShortName}: {TargetVersion} - logging only, no user action required", 
                        product.Name, updateInfo.Version);
                    
                    // The state is built from the found update and the installed version, then
                    // saved as Pending, so the update is stored without a file being downloaded.
                    var logOnlyCleanupState = DownloadStateInfo.FromUpdateInfo(updateInfo, product.Version, string.Empty);
                    logOnlyCleanupState.State = DownloadState.Pending;
                    await _downloadStateManager.SaveDownloadStateAsync(logOnlyCleanupState);

                    await MarkCheckSucceededAsync(product);
                    return true;
                }
                else
                {
                    _logger.LogInformation("Starting automatic download for {ProductShortName} {ProductVersion}", 
                        product.Name, product.Version);
                }

                // Start background download
                _ = Task.Run(() => RunUpdaterAsync(product, updateInfo));

                await MarkCheckSucceededAsync(product);
                return true;
            }
            catch (Exception ex)
            {
                // Download state for this product and version is cleaned up because processing
                // stopped partway, then false is returned.
                _logger.LogError(ex, "Error checking product {ProductShortName}",
                    product.Name);
                
                // Clean up download state since we can't proceed with update processing
                await _downloadManager.CleanupDownloadsAsync(product.Name, product.Version);
                
                return false;
            }
        }
    }
}
