using System;
using System.Linq;
using System.Net.Http;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Welvidex.Updater.Core;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Gui.Interfaces;


namespace Welvidex.Updater.Service.Services;

internal partial class UpdaterBackgroundService : BackgroundService, IUpdaterService
{
    private async Task CleanupAsync()
    {
        try
        {
            _logger.LogInformation("Running cleanup of obsolete data");
            var removedCount = await _cleanupService.CleanupObsoleteRegistrationsAsync();
            if (removedCount > 0)
            {
                _logger.LogInformation("Cleanup removed {Count} obsolete entries", removedCount);
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Error during cleanup");
        }
    }

    public async Task DeferUpdateAsync(string productName, FullVersion currentVersion, FullVersion targetVersion)
    {
        try
        {
            _logger.LogInformation("Deferring update for {ProductName}", productName);
            var settings = await _userSettingsProvider.GetSettingsAsync();
            var now = DateTimeOffset.UtcNow;
            var preference = new UpdateSkipPreference
            {
                ProductName = productName,
                CurrentVersion = currentVersion,
                TargetVersion = targetVersion,
                SkipType = SkipType.DeferUntilTime,
                DeferUntil = now.AddHours(settings.LaterDeferDuration),
                CreatedAt = DateTimeOffset.UtcNow
            };
            await _skipPreferenceManager.SaveSkipPreferenceAsync(preference);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Error deferring update for {ProductName}", productName);
        }
    }

#if UBS_DUPLICATE_MEMBER // ExecuteAsync: the copy in UpdaterBackgroundService.cs is built (fullest); this one stays out of the build
    protected override async Task ExecuteAsync(CancellationToken stoppingToken)
    {
        _logger.LogInformation("Service started");
        _serviceStartTime = DateTimeOffset.UtcNow;

        try
        {
            // Subscribe to registration events for real-time updates
            _registrationService.RegistrationAdded += async registration =>
            {
                await CheckSingleProductAsync(registration);
            };
            // Check initial policy and set up appropriately
            var initialPolicy = _policyProvider.GetPolicy();
            _lastKnownPolicy = initialPolicy;

            var settings = await _userSettingsProvider.GetUserSettingsAsync();

            var previousPolicy = settings.LastAppliedPolicy;
            if (previousPolicy != initialPolicy)
            {
                _logger.LogInformation("Policy changed from {OldPolicy} to {NewPolicy}",
                    previousPolicy, initialPolicy);

                await _policyTransitionHandler.HandlePolicyChangeAsync(previousPolicy, initialPolicy);
            }
            else
            {
                if (initialPolicy != ManualUpdatePolicyMode.Disabled)
                {
                    _autoStartManager.EnableStartup();
                }
                await _policyTransitionHandler.EnableAutoStartAsync(initialPolicy);
            }

            // 1. Handle self-update based on policy
            await HandleSelfUpdateOnlyAsync(initialPolicy);

            // 1b. Handle helper executable download during startup
            await _selfUpdateManager.HandleUpdaterHelperDownloadAsync();

            if (_trayIconService != null)
            {
                // Start status monitoring (only active instance per PC)
                _trayIconService.StartStatusMonitoring();
                UpdateTrayIconStatus(); // Initial state based on transients

                if (_startupOptions.ShowBackgroundProgressOnStartup)
                {
                    _logger.LogInformation("Triggering background progress on startup due to command line option");
                    _trayIconService.TriggerBackgroundProgress();
                }
            }
            // Start progress monitoring
            _ = Task.Run(_registrationService.MonitorProductUpdateProgress, stoppingToken);
            // 2. Initial freshness check
            await EnsureProductRegistrationsFreshAsync();

            await CleanupAsync();
            await CheckForPendingInstallationsAsync();

            var initialSettings = await _userSettingsProvider.GetUserSettingsAsync();

            // 3. Start monitoring without initial check
            _ = Task.Run(() => _registrationService.MonitorUserSettingsFileAsync(initialSettings), stoppingToken);
            _ = Task.Run(_registrationService.MonitorRegistrationFileAsync, stoppingToken);

            // 4. Periodic cleanup scheduling operations
            _cleanupTimer = new Timer(_registrationService.CleanEnvironment, null,
                TimeSpan.FromSeconds(initialSettings.CleanupInitialDelaySeconds),
                TimeSpan.FromMinutes(initialSettings.CleanupIntervalMinutes));

            // 4B. Initialize apphost management with early monitoring
            _selfUpdateManager.InitializeApphostManagement();

            while (!stoppingToken.IsCancellationRequested)
            {
                try
                {
                    await CheckPolicyAndSettingsAsync();

                    UpdateTrayIconStatus();
                }
                catch (OperationCanceledException)
                {
                    break;
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "Error in main service loop");
                }

                var currentSettings = await _userSettingsProvider.GetUserSettingsAsync();
                await Task.Delay(TimeSpan.FromMinutes(currentSettings.MonitoringIntervalMinutes), stoppingToken);
            }
        }
        catch (Exception ex)
        {
            _logger.LogCritical(ex, "Service crashed");
            throw;
        }
        finally
        {
            _logger.LogInformation("Service stopping");
            _trayIconService?.Dispose();
        }
    }
#endif

        /// <summary>
        /// Perform a manual check by triggering the standard background update process.
        /// </summary>
        public async Task<bool> PerformManualUpdateCheckAsync()
        {
            if (!CanForceUpdateCheck)
            {
                _logger.LogInformation("ForceMode disabled, skipping manual update check");
                return false;
            }

            if (_policyProvider.GetCurrentPolicy() == ManualUpdatePolicyMode.ViewOnly)
            {
                _logger.LogInformation("Manual update check skipped: updates are disabled by policy");
                return false;
            }

            _lastForceCheckTime = DateTimeOffset.UtcNow;

            try
            {
                _logger.LogInformation("Manual check triggered - simulating policy RequiredWithoutCheck and settings (disabled) for forced background update");
                var registrations = (await _registryManager.GetRegisteredProductsAsync())
                    .OrderBy(GetUpdateCheckPriority)
                    .ToList();
                await CheckUpdatesForRegistrationsAsync(registrations, true);
                return true;
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Error in manual update check");
                return true;
            }
        }
}
