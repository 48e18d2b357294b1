using System.Collections.Concurrent;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Exceptions;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Logging;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Service.Configuration;
using Welvidex.Updater.Service.Infrastructure;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Installation;
using Welvidex.Updater.Service.Services.Operations;
using Welvidex.Updater.Service.Services.Requests;
using Welvidex.Updater.Service.Services.Registration;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Background service that periodically checks for software updates and downloads them if available.
/// </summary>
internal partial class UpdaterBackgroundService : BackgroundService, IUpdaterService
{
    private ITranslator StringTranslatorCs { get; }

    private static readonly TimeSpan MinimumTrayIconUpdateInterval = TimeSpan.FromMilliseconds(500);
    private static readonly TimeSpan ForceCheckCooldown = TimeSpan.FromSeconds(UpdaterConstants.FORCE_UPDATE_CHECK_COOLDOWN_SECONDS);
    
    // Operation key prefixes
    private const string OperationKeyPrefix_Download = "download";
    private const string OperationKeyPrefix_Install = "install";
    
    private DateTimeOffset _lastForceCheckTime = DateTimeOffset.MinValue;
    
    /// <summary>
    /// Whether a force update check can be performed (respects cooldown)
    /// </summary>
    public bool CanForceUpdateCheck => DateTimeOffset.Now - _lastForceCheckTime >= ForceCheckCooldown;
    
    private readonly ILogger<UpdaterBackgroundService> _logger;
    private readonly NamedPipeServer _namedPipeServer;
    private readonly ProductRegistryManager _registryManager;
    private readonly IUpdateDownloadManager _downloadManager;
    private readonly DownloadStateManager _downloadStateManager;
    private readonly IUpdateSkipPreferenceManager _skipPreferenceManager;
    private readonly UpdateInstallationManager _installationManager;
    private readonly ProductCleanupService _cleanupService;
    private readonly IHttpClientFactory _httpClientFactory;
    private readonly ILoggerFactory _loggerFactory;
    private readonly IUserSettingsProvider _userSettingsProvider;
    private readonly IAutoStartManager _autoStartManager;
    private readonly IManualUpdatePolicyProvider _policyProvider;
    private readonly ITrayIconService? _trayIconService;
    private readonly INotificationService? _notificationService;
    private readonly IDownloadProgressTracker _progressTracker;
    private readonly IHostApplicationLifetime _hostLifetime;
    private readonly SelfUpdateManager _selfUpdateManager;
    private readonly ProductRegistrationService _registrationService;
    private readonly StartupOptions _startupOptions;
    private readonly ManualUpdatePolicyTransitionHandler _policyTransitionHandler;
    private Timer? _cleanupTimer;
    private DateTimeOffset _serviceStartTime;
    internal ManualUpdatePolicyMode _lastKnownPolicy;
    
    // Track active operations for tray icon with their last update timestamps
    private readonly Dictionary<string, TrayIconOperation> _activeOperations = new();
    private readonly Dictionary<string, DateTimeOffset> _lastTrayIconUpdateTimes = new();
    private readonly object _operationsLock = new();

    public UpdaterBackgroundService(
        ILogger<UpdaterBackgroundService> logger,
        NamedPipeServer namedPipeServer,
        ProductRegistryManager registryManager,
        IUpdateDownloadManager downloadManager,
        DownloadStateManager downloadStateManager,
        IUpdateSkipPreferenceManager skipPreferenceManager,
        UpdateInstallationManager installationManager,
        ProductCleanupService cleanupService,
        IHttpClientFactory httpClientFactory,
        ILoggerFactory loggerFactory,
        ITranslator translator,
        IAutoStartManager autoStartManager,
        IDownloadProgressTracker progressTracker,
        IUserSettingsProvider userSettingsProvider,
        IHostApplicationLifetime hostLifetime,
        SelfUpdateManager selfUpdateManager,
        ProductRegistrationService registrationService,
        StartupOptions startupOptions,
        IManualUpdatePolicyProvider policyProvider,
        ITrayIconService? trayIconService = null,
        INotificationService? notificationService = null)
    {
        _logger = logger;
        _namedPipeServer = namedPipeServer;
        _registryManager = registryManager;
        _downloadManager = downloadManager;
        _downloadStateManager = downloadStateManager;
        _skipPreferenceManager = skipPreferenceManager;
        _installationManager = installationManager;
        _cleanupService = cleanupService;
        _httpClientFactory = httpClientFactory;
        _loggerFactory = loggerFactory;
        StringTranslatorCs = translator;
        _autoStartManager = autoStartManager;
        _progressTracker = progressTracker;
        _userSettingsProvider = userSettingsProvider;
        _hostLifetime = hostLifetime;
        _selfUpdateManager = selfUpdateManager;
        _registrationService = registrationService;
        _startupOptions = startupOptions;
        _policyProvider = policyProvider;
        _trayIconService = trayIconService;
        _notificationService = notificationService;

        _policyTransitionHandler = new ManualUpdatePolicyTransitionHandler(
            loggerFactory.CreateLogger<ManualUpdatePolicyTransitionHandler>(),
            downloadStateManager,
            downloadManager,
            registryManager,
            autoStartManager);

        _policyTransitionHandler.SetForceUpdateCheckCallback(ForceUpdateCheckForProducts);

        _policyProvider.PolicyChanged += OnPolicyChanged;
        _registrationService.SetUpdateCheckTrigger(registration => _ = TriggerUpdateCheckAsync(registration));
    }

    protected override async Task ExecuteAsync(CancellationToken stoppingToken)
    {
        _logger.LogInformation("UpdaterBackgroundService is starting.");

        try
        {
            _ = Task.Run(() => _namedPipeServer.StartAsync(stoppingToken));
            _logger.LogInformation("NamedPipeServer started and ready to accept connections.");

            await RestoreActiveOperationsAsync();
        }
        catch (OperationCanceledException)
        {
            return;
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to start NamedPipeServer. Service cannot function without IPC capability.");
            throw;
        }

        if (_trayIconService != null)
        {
            // Start status monitoring: the tray icon, then its state from the operations and downloads
            _trayIconService.Initialize();
            await UpdateTrayIconForVerifiedDownloadsAsync();
            if (_startupOptions.ShowManagerOnStartup)
                _trayIconService.ShowManagerWindow();
        }

        await CheckForPendingInstallationsAsync();

        _serviceStartTime = DateTimeOffset.Now;

        await CheckForPendingInstallationsAsync();
        await CleanupObsoleteOperationsAsync();
        await CleanupObsoleteRegistrationsAsync();
        await ApplyManualUpdatePolicyAtStartupAsync();

        _cleanupTimer = new Timer(
            async state => await CleanupObsoleteOperationsAsync(),
            state: null,
            dueTime: TimeSpan.FromHours(1),
            period: TimeSpan.FromHours(1));

        // The updater is a product too: register it, and watch its install directory for a self-update
        await _selfUpdateManager.RegisterSelfAsync();
        _selfUpdateManager.StartInstallDirectoryMonitor();

        // Always do an initial check when service starts (once per 24h) regardless of policy
        await PerformPeriodicUpdateChecksAsync();

        // Then again at the user's check interval, until the service stops.
        while (!stoppingToken.IsCancellationRequested)
        {
            var settings = await _userSettingsProvider.GetSettingsAsync();
            await Task.Delay(TimeSpan.FromMinutes(settings.PeriodicCheckInterval), stoppingToken);
            await PerformPeriodicUpdateChecksAsync();
        }
    }

    /// <summary>
    /// Triggers an immediate check for the specified product, bypassing the once-per-24h limit.
    /// Used when user manually triggers a reset/reinstall from the tray icon double-click.
    /// </summary>
    public async Task TriggerUpdateCheckAsync(ProductRegistration registration)
    {
        _logger.LogInformation("[{ProductName}] TriggerUpdateCheckAsync called - forcing download regardless of policy or last check time",
            registration.Name);

        // Fire-and-forget to avoid blocking the NamedPipeServer event loop.
        _ = Task.Run(async () =>
        {
            // Clear pending downloads only for non-Auto policies
            // With Auto policy, the NEW version check or the triggered download will clear it
            if (_policyProvider.GetCurrentPolicy() == ManualUpdatePolicyMode.Allowed)
            {
                _logger.LogInformation("[{ProductName}] Force check: keeping pending downloads (Auto policy)", 
                    registration.Name);
            }
            else
            {
                // Non-Auto policies: clear to allow fresh start
                _logger.LogInformation("[{ProductName}] Force check: clearing pending downloads (Manual policy)", 
                    registration.Name);
                await _downloadStateManager.ClearPendingAsync(registration.Name);
            }
            
            // Continue with normal flow
            await CheckAndDownloadUpdateForProductAsync(registration, forceCheck: true);
        });
    }

    /// <summary>
    /// Triggers an immediate installation for a product from the tray icon context menu.
    /// Downloads the update if needed, then installs it.
    /// </summary>
    public async Task TriggerInstallationAsync(string productName, FullVersion currentVersion, FullVersion targetVersion)
    {
        _logger.LogInformation("[{ProductName}] TriggerInstallationAsync called - installing version {Version}", 
            productName, targetVersion);

        try
        {
            // The UI already checked and got the version from server
            // Now we need to download if not already pending, then install
            
            var pendingOps = await _downloadStateManager.GetPendingDownloadAsync(productName);
            
            // Check for orphaned installation (ReadyToInstall but system changed)
            if (pendingOps.HasValue && 
                pendingOps.Value.status.IsReadyToInstall() && 
                pendingOps.Value.targetVersion == targetVersion)
            {
                var isSystemChanged = !pendingOps.Value.CheckIfStillValid(currentVersion).isStillValid;
                
                if (isSystemChanged)
                {
                    _logger.LogInformation("[{ProductName}] Orphaned installation detected (version {Version}, system changed). Re-downloading to get fresh files.", 
                        productName, targetVersion);
                    
                    await _downloadStateManager.ClearPendingAsync(productName);
                    await _downloadManager.CleanupDownloadsAsync(productName, currentVersion);
                    pendingOps = null;
                }
            }
            
            var downloadKey = $"{OperationKeyPrefix_Download}_{productName}_{targetVersion:P}";
            var installKey = $"{OperationKeyPrefix_Install}_{productName}_{targetVersion:P}";
            
            // If not already downloaded and ready, download first
            if (!pendingOps.HasValue || !pendingOps.Value.status.IsReadyToInstall() || pendingOps.Value.targetVersion != targetVersion)
            {
                _logger.LogInformation("[{ProductName}] Update needs download before installation", productName);
                
                // Track download operation
                AddOrUpdateOperation(downloadKey, TrayIconOperation.ForDownloading(productName, targetVersion, 0), forceUpdate: true);
                
                // Download the update
                var downloadResult = await DownloadUpdateAsync(productName, currentVersion, targetVersion);
                
                // Remove download operation
                RemoveOperation(downloadKey);
                
                // Check download completion
                if (!downloadResult.status.IsFile())
                {
                    _logger.LogWarning("[{ProductName}] Download incomplete, cannot install: {Status}", productName, downloadResult.status);
                    SafeUpdateTrayIconStatus(TrayIconStatus.Idle, productName);
                    throw new OperationCanceledException($"Download was not completed: {downloadResult.status}");
                }
                
                pendingOps = downloadResult;
                _logger.LogInformation("[{ProductName}] Download completed, proceeding to installation", productName);
            }
            
            // Now install - track installation operation
            AddOrUpdateOperation(installKey, TrayIconOperation.ForInstalling(productName, targetVersion, null, DateTimeOffset.Now), forceUpdate: true);
            
            var updateResult = await InstallUpdateAsync(productName, currentVersion, targetVersion);
            
            // Remove installation operation
            RemoveOperation(installKey);
            
            if (updateResult.Status == UpdateStatus.LockNotAcquired)
            {
                _logger.LogWarning("[{ProductName}] Installation could not proceed: {Reason}", productName, updateResult.Message);
                SafeUpdateTrayIconStatus(TrayIconStatus.Idle, productName);
                return;
            }
            
            if (updateResult.Status != UpdateStatus.Installed)
            {
                _logger.LogError("[{ProductName}] Installation failed: {Status}", productName, updateResult.Status);
                
                var errorInfo = new UpdateErrorInfo
                {
                    ProductName = productName,
                    FromVersion = currentVersion,
                    ToVersion = targetVersion,
                    ErrorStatus = updateResult.Status,
                    ErrorMessage = updateResult.Message
                };
                
                await SendUpdateAvailableNotificationAsync(productName);
                SafeUpdateTrayIconStatus(TrayIconStatus.Idle, productName);
                
                throw new UpdateInstallationException(updateResult.Status, errorInfo);
            }
            
            _logger.LogInformation("[{ProductName}] Installation completed successfully", productName);
            SafeUpdateTrayIconStatus(TrayIconStatus.Idle, productName);
        }
        catch (Exception ex) when (ex is not UpdateInstallationException)
        {
            _logger.LogError(ex, "[{ProductName}] Error during installation trigger", productName);
            SafeUpdateTrayIconStatus(TrayIconStatus.Idle, productName);
            
            throw new UpdateInstallationException(UpdateStatus.UnknownError, ex, new UpdateErrorInfo
            {
                ProductName = productName,
                FromVersion = currentVersion,
                ToVersion = targetVersion,
                ErrorStatus = UpdateStatus.UnknownError,
                ErrorMessage = $"Installation trigger failed: {ex.Message}",
                StackTrace = ex.StackTrace,
            });
        }
    }

#if UBS_DUPLICATE_MEMBER // DeferUpdateAsync: the copy in UpdaterBackgroundService.DeferAndManualCheck.cs is built (it defers for UserSettings.LaterDeferDuration hours); this one stays out of the build
    /// <summary>
    /// Defers an update installation to the next application launch.
    /// </summary>
    public async Task DeferUpdateAsync(string productName, FullVersion currentVersion, FullVersion targetVersion)
    {
        _logger.LogDebug("[{ProductName}] DeferUpdateAsync called - marking update for deferred installation",
            productName);

        var pendingOps = await _downloadStateManager.GetPendingDownloadAsync(productName);
        
        if (pendingOps.HasValue)
        {
            // Mark as deferred until closed for next launch installation
            var updatedOps = pendingOps.Value.WithStatus(PendingUpdateStatus.ReadyToInstallDeferredUntilClosed);
            await _downloadStateManager.AddOrUpdatePendingAsync(updatedOps);
            
            await _downloadStateManager.AddVetoedVersionAsync(productName, targetVersion);
            
            _logger.LogInformation("[{ProductName}] Update for version {Version} deferred successfully - from now on, the update will be installed at the next launch of the product",
                productName, targetVersion);
        }
        else
        {
            _logger.LogWarning("[{ProductName}] No pending download found to defer for version {Version} - no action taken",
                productName, targetVersion);
        }
    }
#endif

    /// <summary>
    /// Marks a specific build version as skipped.
    /// </summary>
    public async Task SkipBuildAsync(string productName, FullVersion currentVersion, FullVersion targetVersion)
    {
        _logger.LogInformation("[{ProductName}] SkipBuildAsync called - marking version {Version} as skipped",
            productName, targetVersion);

        try
        {
            // Add to veto list
            await _downloadStateManager.AddVetoedVersionAsync(productName, targetVersion);
            
            // Clear pending downloads for this version
            var pendingOps = await _downloadStateManager.GetPendingDownloadAsync(productName);
            if (pendingOps.HasValue && pendingOps.Value.targetVersion == targetVersion)
            {
                await _downloadStateManager.ClearPendingAsync(productName);
                _logger.LogDebug("[{ProductName}] Cleared pending download for skipped version {Version}",
                    productName, targetVersion);
            }

            _logger.LogInformation("[{ProductName}] Version {Version} successfully marked as skipped",
                productName, targetVersion);

            try
            {
                await _notificationService!.ShowNotificationAsync(
                    StringTranslatorCs.Translate("UpdaterNotifications.BuildSkipped.Title"),
                    string.Format(StringTranslatorCs.Translate("UpdaterNotifications.BuildSkipped.Message"), productName, targetVersion),
                    NotificationType.Information);
            }
            catch (Exception notifEx)
            {
                _logger.LogWarning(notifEx, "[{ProductName}] Failed to send skip notification", productName);
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{ProductName}] Error during skip version operation for version {Version}",
                productName, targetVersion);
        }
    }

    /// <summary>
    /// Adds a product to the never-update list (Accio ignores it permanently).
    /// </summary>
    public async Task NeverUpdateProductAsync(string productName, FullVersion currentVersion)
    {
        _logger.LogInformation("[{ProductName}] NeverUpdateProductAsync called - adding product to permanent skip list",
            productName);

        try
        {
            // Add product to never-update list
            await _skipPreferenceManager.SaveSkipPreferenceAsync(new UpdateSkipPreference
            {
                ProductName = productName,
                CurrentVersion = currentVersion,
                TargetVersion = currentVersion,
                SkipType = SkipType.NeverForProduct,
                CreatedAt = DateTimeOffset.UtcNow,
            });

            _logger.LogInformation("[{ProductName}] Product successfully added to never-update list",
                productName);

            // Notify via tray icon
            try
            {
                await _notificationService!.ShowNotificationAsync(
                    StringTranslatorCs.Translate("UpdaterNotifications.ProductSkipped.Title"),
                    string.Format(StringTranslatorCs.Translate("UpdaterNotifications.ProductSkipped.Message"), productName),
                    NotificationType.Information);
            }
            catch (Exception notifEx)
            {
                _logger.LogWarning(notifEx, "[{ProductName}] Failed to send skip groups notification", productName);
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{ProductName}] Error adding product to never-update list",
                productName);
        }
    }

    /// <summary>
    /// Checks if the updater can safely exit without interrupting update operations.
    /// </summary>
    public bool CanExitSafely()
    {
        lock (_operationsLock)
        {
            // CanExitSafely returns true if no installation is in progress
            // Downloading operations don't prevent exit since they're cancellable
            return !_activeOperations.Values.Any(o => o.Status == TrayIconStatus.Installing);
        }
    }

    /// <summary>
    /// Requests the updater to exit safely, stopping downloads if in progress.
    /// </summary>
    public async Task RequestExitAsync()
    {
        _logger.LogInformation("UpdaterBackgroundService.RequestExitAsync called - requesting safe shutdown");

        try
        {
            // Stop accepting new operations
            // The actual service shutdown is handled by calling Dispose() in TrayIconService
            
            _logger.LogInformation("UpdaterBackgroundService exit request processed - ready to shutdown");

            // Give a brief moment for cleanup to start
            await Task.Delay(TimeSpan.FromMilliseconds(100));
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Error processing exit request");
            throw;
        }
    }
    
    /// <summary>
    /// Forces an immediate update check for all monitored products, bypassing the 24h window.
    /// </summary>
    /// <returns>True if check was initiated, false if cooldown is still active</returns>
    public async Task<bool> ForceUpdateCheckAsync()
    {
        if (!CanForceUpdateCheck)
        {
            _logger.LogInformation("Force update check blocked - cooldown active");
            return false;
        }
        
        _logger.LogInformation("ForceUpdateCheckAsync called - triggering immediate check for all monitored products");
        _lastForceCheckTime = DateTimeOffset.Now;

        try
        {
            // Clear pending downloads only for non-Auto policies
            // With Auto policy, the NEW version check will handle clearing if needed
            if (_policyProvider.GetCurrentPolicy() == ManualUpdatePolicyMode.Allowed)
            {
                _logger.LogInformation("Force check: keeping pending downloads (Auto policy)");
            }
            else
            {
                // Non-Auto policies: clear to allow fresh start
                _logger.LogInformation("Force check: clearing pending downloads (Manual policy)");
                await _downloadStateManager.ClearPendingAsync();
            }

            // Get all monitored products from registry
            var registrations = await _registryManager.GetRegisteredProductsAsync();
            var productList = registrations.ToList();
            
            if (productList.Count == 0)
            {
                _logger.LogInformation("No monitored products found for force check");
                return true;
            }
            
            _logger.LogInformation("Force checking {Count} products (excluding skipped)", productList.Count);
            
            // Trigger immediate check for each product, bypassing the 24-hour limit
            await CheckUpdatesForRegistrationsAsync(productList, forceCheck: true);
            
            _logger.LogInformation("Force check completed for all monitored products");
            return true; // Check was performed
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Error during force update check on products");
            return false;
        }
    }

    /// <summary>
    /// Checks for available updates for the specified product and version.
    /// </summary>
    /// <remarks>
    /// Returns information about available updates, including compatibility warnings if applicable.
    /// </remarks>
    private async Task<UpdateInfo> CheckForUpdatesAsync(string productName, FullVersion currentVersion, UpdateStrategy updateStrategy = UpdateStrategy.Major)
    {
        _logger.LogInformation("[{ProductName}] Checking for updates for version {CurrentVersion} with strategy {UpdateStrategy}",
            productName, currentVersion, updateStrategy);

        var updateService = new WebApiClientService(_loggerFactory.CreateLogger<WebApiClientService>(),
            _httpClientFactory.CreateClient(WebApiClientOptions.HttpClientServerName), StringTranslatorCs);

        var updateCheckResult = await updateService.CheckForUpdatesAsync(productName, currentVersion, updateStrategy: updateStrategy);
        return updateCheckResult.IsSuccess ? updateCheckResult.Value : throw new HttpRequestException(updateCheckResult.Error.Message);
    }

    /// <summary>
    /// Installs an update for the specified product and version, using a shared lock for safety.
    /// </summary>
    private async Task<UpdateResult> InstallUpdateAsync(string productName, FullVersion version, FullVersion targetVersion)
    {
        _logger.LogInformation("[{ProductName}] Installing update for version {Version}", productName, version);

        var updateResult = await _installationManager.InstallUpdateUnderLockAsync(productName, version, targetVersion);
        if (updateResult.Status != UpdateStatus.LockNotAcquired)
            await InstallationLock.Instance.ReleaseAsync();

        if (updateResult.Status == UpdateStatus.Installed)
        {
            await _skipPreferenceManager.RemoveAllPreferencesForProductAsync(productName, version);
            var pendingOps = await _downloadStateManager.GetPendingDownloadAsync(productName);
            if (pendingOps.HasValue && pendingOps.Value.targetVersion == targetVersion)
                await _downloadStateManager.MarkAsInstalledAsync(productName);
        }

        _logger.LogInformation("[{ProductName}] Update installation completed with status: {Status}", productName, updateResult.Status);
        return updateResult;
    }

    /// <summary>
    /// Checks and processes any pending update actions from Pipe.
    /// </summary>
    /// <remarks>
    /// This method examines pending downloads and installs/applies
    /// them based on product state and update policies.
    /// </remarks>
    private async Task CheckForPendingInstallationsAsync()
    {
        _logger.LogDebug("Checking for pending update actions.");

        var allPending = await _downloadStateManager.GetAllPendingDownloadsAsync();

        if (!allPending.Any())
        {
            _logger.LogDebug("No pending updates found.");
            return;
        }

        foreach (var pendingUpdateOps in allPending.Where(o => o.status != PendingUpdateStatus.ReadyToInstallDeferredUntilClosed))
        {
            var pendingStr = pendingUpdateOps.ToString();
            _logger.LogDebug("Checking pending update {Details}", pendingStr);

            // Verify that the pending update is still valid.
            // First, get current installed version to determine if update is still needed
            var currentVersion = (await _registryManager.GetRegisteredProductsAsync()).FirstOrDefault(r => r.Name == pendingUpdateOps.productName)?.Version;
            
            var (reason, isStillValid) = pendingUpdateOps.CheckIfStillValid(currentVersion);

            if (!isStillValid)
            {
                _logger.LogInformation("Pending update for {ProductName} ({FilePath}): {Reason}",
                    pendingUpdateOps.productName, pendingUpdateOps.filePath, reason);
                
                await _downloadStateManager.ClearPendingAsync(pendingUpdateOps.productName);
                continue;
            }

            // Only proceed with installation if policy allows it automatically
            var shouldInstallUpdate = pendingUpdateOps.status.IsReadyToInstall() &&
                                     this._policyProvider.GetCurrentPolicy() != ManualUpdatePolicyMode.FullyManaged &&
                                     this._policyProvider.GetCurrentPolicy() != ManualUpdatePolicyMode.ViewOnly &&
                                     !_startupOptions.ShowManagerOnStartup;

            if (shouldInstallUpdate)
            {
                _logger.LogInformation("Update {OperationId} is ready to install and policy allows, attempting update application.",
                    pendingStr);
                
                try
                {
                    var result = await _installationManager.InstallUpdateFromPendingAsync(pendingUpdateOps);
                    _logger.LogInformation("Update {OperationId} completed with status {Status}",
                        pendingStr, result.Status);

                    if (result.Status == UpdateStatus.Installed)
                    {
                        await InstallationLock.Instance.ReleaseAsync();
                        _ = Task.Run(async () =>
                        {
                            try
                            {
                                await Task.Delay(TimeSpan.FromSeconds(10));
                                await InstallationLock.Instance.ClearAsync();
                            }
                            catch (Exception clearEx)
                            {
                                _logger.LogError(clearEx, "Failed to clear installation lock after post-install delay");
                            }
                        });
                    }
                    else
                    {
                        await InstallationLock.Instance.ReleaseAsync();
                        if (result.Status != UpdateStatus.LockNotAcquired)
                            await InstallationLock.Instance.ClearAsync();
                    }
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, "Unhandled exception during startup installation {OperationId}", pendingStr);
                    await InstallationLock.Instance.ReleaseAsync();
                    await InstallationLock.Instance.ClearAsync();
                }
            }
            else
            {
                if (pendingUpdateOps.status.IsReadyToInstall())
                    _logger.LogInformation("Update {OperationId} is ready but policy ({Policy}, user started: {UserStarted}) prevents automatic installation.",
                        pendingStr, this._policyProvider.GetCurrentPolicy(), _startupOptions.ShowManagerOnStartup);
            }
        }
    }

    /// <summary>
    /// Performs periodic update checks on a set schedule or at startup.
    /// This method handles checking for updates in the background.
    /// </summary>
    private async Task PerformPeriodicUpdateChecksAsync()
    {
        var registrations = await _registryManager.GetRegisteredProductsAsync();

        if (!registrations.Any())
        {
            _logger.LogWarning("No registered products found.");
        }
        
        _logger.LogDebug("Found {Count} product registrations.", registrations.Count());
        await CheckUpdatesForRegistrationsAsync(registrations);
    }

    private static int GetUpdateCheckPriority(ProductRegistration product)
    {
        // Prioritize Gestion products
        if (product.Name.Contains("Gestion"))
            return 0; // Highest priority
        
        // Then other products that haven't been updated recently
        if (!(product.LastChecked != DateTimeOffset.MinValue && DateTimeOffset.Now - product.LastChecked < TimeSpan.FromHours(6)))
            return 1; // Medium priority
        
        // Recently checked products last
        return 2; // Lowest priority
    }

    /// <summary>
    /// Handles policy changes detected by the policy provider.
    /// </summary>
    private void OnPolicyChanged(object? sender, PolicyChangedEventArgs e)
    {
        _ = Task.Run(async () =>
        {
            _logger.LogInformation("Policy changed from {OldMode} to {NewMode} (source: {Source})",
                e.PreviousMode, e.NewMode, sender);

            if (e.NewMode == ManualUpdatePolicyMode.Allowed && e.PreviousMode == ManualUpdatePolicyMode.FullyManaged)
            {
                var preserveMode = (await _userSettingsProvider.GetSettingsAsync()).LastKnownPolicyMode;
                if (preserveMode != ManualUpdatePolicyMode.Allowed)
                {
                    await SavePolicyModeAsync(preserveMode);
                    _logger.LogInformation("Policy updated: restoring original PolicyMode={PolicyMode}, EnableAutoUpdate=true",
                        preserveMode);
                }
                else
                {
                    await SavePolicyModeAsync(e.NewMode);
                }
            }
            else
            {
                await SavePolicyModeAsync(e.NewMode);
            }

            await _policyTransitionHandler.HandlePolicyTransitionAsync(e.PreviousMode, e.NewMode);
        });
    }

    private async Task SavePolicyModeAsync(ManualUpdatePolicyMode mode)
    {
        try
        {
            using var key = Registry.CurrentUser.CreateSubKey(
                $"{RegistryPaths.AccioManagement}\\{RegistryValues.GlobalEntryName}");

            if (key == null)
            {
                _logger.LogError("Failed to open AccioManagement registry key for writing");
                return;
            }

            key.SetValue(RegistryValues.PolicyModeName, mode.ToString());
            _logger.LogInformation("PolicyMode saved to Registry: {Mode}", mode);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Error saving PolicyMode to Registry");
        }
    }

    private void ForceUpdateCheckForProducts(IEnumerable<ProductRegistration> products)
    {
        _ = Task.Run(async () =>
        {
            await CheckUpdatesForRegistrationsAsync(products, forceCheck: true);
        });
    }
    
    private async Task CheckUpdatesForRegistrationsAsync(IEnumerable<ProductRegistration> registrations, bool forceCheck = false)
    {
        // Filter out products in never-update list
        var productsToCheck = new List<ProductRegistration>();
        foreach (var product in registrations)
        {
            if (await _skipPreferenceManager.HasNeverForProductPreferenceAsync(product.Name))
            {
                _logger.LogInformation("[{ProductName}] Skipping: product is in never-update list",
                    product.Name);
                continue;
            }
            productsToCheck.Add(product);
        }

        if (productsToCheck.Count == 0)
        {
            _logger.LogInformation("No products to check for updates (all filtered out)");
            return;
        }

        // Clean up obsolete products and skipped versions before checking updates
        await _cleanupService.CleanupObsoleteRegistrationsAsync();

        // Sort products by priority: Gestion products first, then by last check time
        var orderedRegistrations = productsToCheck
            .OrderBy(p => GetUpdateCheckPriority(p))
            .ThenBy(p => p.LastChecked)
            .ToList();

        _logger.LogDebug("Processing {Count} products in priority order", orderedRegistrations.Count);
        
        // Add checking operations for each product
        var checkingOperationKeys = new HashSet<string>();
        foreach (var product in orderedRegistrations)
        {
            var checkKey = $"check_{product.Name}";
            checkingOperationKeys.Add(checkKey);
            AddOrUpdateOperation(checkKey, TrayIconOperation.ForChecking(product.Name));
        }

        try
        {
            // Process products
            foreach (var product in orderedRegistrations)
            {
                // Perform the update check sequentially instead of in parallel
                var updateResult = await CheckAndDownloadUpdateForProductAsync(product, forceCheck);
                
                if (updateResult == true)
                {
                    _logger.LogDebug("Checking for updates for product {ProductName} completed.", product.Name);
                }
                else
                {
                    _logger.LogDebug("Checking for updates for product {ProductName} failed.", product.Name);
                }
            }

            // Update tray icon with verified updates
            await UpdateTrayIconForVerifiedDownloadsAsync();
        }
        finally
        {
            // Clean up checking operations
            lock (_operationsLock)
            {
                foreach (var key in checkingOperationKeys)
                {
                    _activeOperations.Remove(key);
                }
            }
        }
    }

    /// <summary>
    /// Determines if a product should be checked for updates based on last check time and product state.
    /// Checks every 24 hours regardless of update policy (policy only handles approval/installation).
    /// </summary>
    private async Task<bool> ShouldCheckForUpdate(ProductRegistration product)
    {
        var now = DateTimeOffset.Now;
        var timeSinceLastCheck = now - product.LastChecked;

        // Always check if never checked before
        if (product.LastChecked == DateTimeOffset.MinValue)
        {
            _logger.LogDebug("[{ProductName}] Should check for update - product has never been checked", product.Name);
            return true;
        }

        // Check once per 24 hours regardless of policy
        // The policy determines if found updates are approved/installed, not whether we check
        var shouldCheck = timeSinceLastCheck >= TimeSpan.FromHours((await _userSettingsProvider.GetSettingsAsync()).MinimumHoursBeforeRecheckPerProduct);
        
        if (shouldCheck)
        {
            _logger.LogDebug("[{ProductName}] Should check for update - 24 hours have passed since last check", product.Name);
        }
        else
        {
            _logger.LogDebug("[{ProductName}] Should check for update - {TimeSinceLastCheck} hours since last check (checking every 24h)",
                product.Name, timeSinceLastCheck.TotalHours.ToString("F1"));
        }

        return shouldCheck;
    }

    /// <summary>
    /// Performs update check and download for a single product without installation.
    /// Only downloads updates; installation occurs on next product launch via NamedPipeServer.
    /// </summary>
    private async Task<bool?> CheckAndDownloadUpdateForProductAsync(ProductRegistration product, bool forceCheck = false)
    {
        try
        {
            // NeverAutoInstall policy restricts all automatic operations
            if (_policyProvider.GetCurrentPolicy() == ManualUpdatePolicyMode.FullyManaged)
            {
                _logger.LogDebug("[{ProductName}] Manual update policy prevents automatic checking/downloading",
                    product.Name);

                return true;
            }

            // Check with last 24 hour limit
            var shouldCheck = forceCheck || await ShouldCheckForUpdate(product);
            if (!shouldCheck)
            {
                return null;
            }

            _logger.LogInformation("[{ProductName}] Checking for updates for version {CurrentVersion} ({FullVersion})",
                product.Name, product.Version, product.Version);

            var updateCheckResult = await CheckForUpdatesAsync(product.Name, product.Version, updateStrategy: product.UpdateStrategy);

            // Update last check time
            await MarkCheckSucceededAsync(product);

            switch (updateCheckResult.CheckResult)
            {
                case UpdateCheckResult.UpdateAvailable:
                    var newVersion = updateCheckResult.Version;

                    // Check if this version was skipped previously
                    if (await _skipPreferenceManager.ShouldSkipUpdateAsync(product.Name, product.Version, newVersion))
                    {
                        _logger.LogInformation("[{ProductName}] Skipping: version {Version} is in veto list",
                            product.Name, newVersion);
                        return false;
                    }

                    // Compatibility check
                    if (updateCheckResult.CompatibilityInfo?.NotReady?.Count > 0 && _notificationService != null)
                    {
                        await _notificationService.ShowNotificationAsync(
                            StringTranslatorCs.Translate("UpdaterNotifications.CompatibilityIssue.Title"),
                            StringTranslatorCs.Translate("UpdaterNotifications.CompatibilityIssue.Message"),
                            NotificationType.Warning);
                    }

                    var pendingOps = await DownloadUpdateAsync(product.Name, product.Version, newVersion, updateCheckResult);

                    if (pendingOps.status.IsFile())
                    {
                        _logger.LogInformation("[{ProductName}] Update {Version} downloaded to {FilePath}, awaiting installation at next product launch",
                            product.Name, newVersion, Path.GetFileName(pendingOps.filePath!));
                        await SendUpdateAvailableNotificationAsync(product.Name);
                    }
                    else
                    {
                        _logger.LogWarning("[{ProductName}] Update {Version} download failed or pending",
                            product.Name, newVersion);
                    }

                    return true;
                case UpdateCheckResult.NoUpdateSkipped:
                    _logger.LogDebug("[{ProductName}] Product is in never-update list, skipping check",
                        product.Name);
                    return null;
                case UpdateCheckResult.SkippedBuildTimeExecution:
                    _logger.LogDebug("[{ProductName}] Skipping; build time of version {Version} has not been reached to look for updates",
                        product.Name, updateCheckResult.Version);
                    return null;
                default:
                    // No newer version available — check if we can anticipate an upcoming known build
                    var anticipatedVersion = updateCheckResult.Version > product.Version ? updateCheckResult.Version : new FullVersion();
                    if (anticipatedVersion != new FullVersion())
                    {
                        _logger.LogInformation("[{ProductName}] Anticipating next version {Version} (known build at {BuildTime})",
                            product.Name, anticipatedVersion, updateCheckResult.ReleaseDate);

                        var anticipatedOps = await _downloadManager.DownloadUpdateAsync(updateCheckResult, product.Version, product.UpdateStrategy);

                        if (anticipatedOps.Success)
                        {
                            _logger.LogInformation("[{ProductName}] Anticipated version {Version} downloaded to {FilePath}",
                                product.Name, anticipatedVersion, Path.GetFileName(anticipatedOps.FilePath!));
                        }
                        else
                        {
                            _logger.LogWarning("[{ProductName}] Anticipated version {Version} download failed: {Error}",
                                product.Name, anticipatedVersion, anticipatedOps.Message);
                        }
                    }
                    else
                    {
                        _logger.LogInformation("[{ProductName}] No update available for current version {CurrentVersion}",
                            product.Name, product.Version);
                    }

                    return false;
            }

        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[{ProductName}] An unexpected error occurred during background update check and download",
                product.Name);
            return null;
        }
    }

    /// <summary>
    /// Marks the last check attempt time for a product as of now.
    /// </summary>
    private async Task MarkCheckSucceededAsync(ProductRegistration product)
    {
        product.LastChecked = DateTimeOffset.Now;
        var registrations = await _registryManager.GetRegisteredProductsAsync();
            
        await _registryManager.UpdateLastCheckedAsync(product.Name, product.Version, product.LastChecked);
    }

    /// <summary>
    /// Sends an update notification to the user about an available update for a product.
    /// </summary>
    private async Task SendUpdateAvailableNotificationAsync(string productName)
    {
        try
        {
            await NotifyUpdateReadyAsync(productName);
            _logger.LogInformation("[{ProductName}] Update available notification sent to user", productName);
        }
        catch (Exception ex)
        {
            _logger.LogWarning(ex, "[{ProductName}] Failed to send update available notification", productName);
        }
    }

    /// <summary>
    /// Updates tray icon for products with verified updates.
    /// </summary>
    private async Task UpdateTrayIconForVerifiedDownloadsAsync()
    {
        try
        {
            // Tray should only show products explicitly registered in Registry.
            var monitored = await _registryManager.GetRegisteredProductsAsync();
            if (!monitored.Any())
            {
                _trayIconService?.UpdateStatus(TrayIconStatus.Idle);
                _logger.LogDebug("No registered products - tray icon set to Normal");
                return;
            }

            _logger.LogDebug("Found {Count} monitored products for tray icon check", monitored.Count());

            // Consider all pending downloads (files, including ones not yet verified),
            // regardless of integrity verification. Any active download or pending file should keep the tray icon visible.
            var allDownloadedUpdates = await _downloadStateManager.GetAllPendingDownloadsAsync();
            
            _logger.LogInformation("Found {Count} downloaded updates to check (including unverified)", allDownloadedUpdates.Count());

            // Check if tray icon should be shown
            // Show if:
            // 1. There are new downloads (files ready to install)
            // 2. There are skipped products blocking updates
            var skippedProducts = await _skipPreferenceManager.GetAllPreferencesAsync();

            var hasSkippedProduct = false;

            foreach (var reg in monitored)
            {
                var shouldSkip = await _skipPreferenceManager.HasNeverForProductPreferenceAsync(reg.Name);
                var hasSkippedVersion = allDownloadedUpdates
                    .Any(u => string.Equals(u.productName, reg.Name, StringComparison.OrdinalIgnoreCase));

                _logger.LogDebug("Product {ProductName}: ShouldSkipProduct={ShouldSkip}, HasSkippedVersion={HasSkippedVersion}",
                    reg.Name, shouldSkip, hasSkippedVersion);

                if (shouldSkip || hasSkippedVersion)
                {
                    hasSkippedProduct = true;
                    break;
                }
            }

            var hasNewDownloads = allDownloadedUpdates.Any(o => o.status.IsFile());

            if (!hasNewDownloads && !hasSkippedProduct)
            {
                // No verified downloads and no skipped products — show the static Services
                // icon only while a product is missing from Registry. If the registry contains
                // products, show the normal icon.
                var registryProducts = await _registryManager.GetRegisteredProductsAsync();
                if (registryProducts == null || !registryProducts.Any())
                {
                    _trayIconService?.UpdateStatus(TrayIconStatus.Idle);
                    _logger.LogDebug("No registry entries found - tray icon shows Services icon");
                }
                else
                {
                    _trayIconService?.UpdateStatus(TrayIconStatus.Idle);
                    _logger.LogDebug("Registry entries present - tray icon set to Normal");
                }
            }

            // Add separate tray operations for new updates based on priority order
            foreach (var monitoredProduct in monitored)
            {
                var productName = monitoredProduct.Name;
                
                // Find matching new available update for this product
                var matchingUpdate = allDownloadedUpdates
                    .Where(u => u.status.IsFile() && 
                                string.Equals(u.productName, productName, StringComparison.OrdinalIgnoreCase))
                    .FirstOrDefault(u => u.status != PendingUpdateStatus.ReadyToInstallDeferredUntilClosed);

                _logger.LogInformation("Matching update for {ProductName}: {MatchingUpdate}",
                    productName, matchingUpdate.productName != null ? "found" : "not found");
                
                if (matchingUpdate.productName != null)
                {
                    // Determine the display state based on veto/skip priority hierarchy
                    bool shouldShowSkipped = false;
                    
                    // Check veto first (highest priority)
                    var isVetoed = await _skipPreferenceManager.ShouldSkipUpdateAsync(productName, matchingUpdate.currentVersion, matchingUpdate.targetVersion);
                    if (isVetoed)
                    {
                        shouldShowSkipped = true;
                        _logger.LogInformation("[{ProductName}] Version {Version} is vetoed (blocked), showing skipped state",
                            productName, matchingUpdate.targetVersion);
                    }
                    else
                    {
                        if (_policyProvider.GetCurrentPolicy() == ManualUpdatePolicyMode.FullyManaged)
                        {
                            shouldShowSkipped = true;
                            _logger.LogInformation("[{ProductName}] Policy is OFF - showing new version {Version} in tray but scheduling for archival (options bypassed)",
                                productName, matchingUpdate.targetVersion);

                            await _downloadStateManager.AddVetoedVersionAsync(productName, matchingUpdate.targetVersion);
                        }
                        else
                        {
                            shouldShowSkipped = false;
                            _logger.LogInformation("[{ProductName}] Version {Version} is new, showing new version state",
                                productName, matchingUpdate.targetVersion);
                        }
                    }
                    
                    if (shouldShowSkipped)
                    {
                        // Product is skipped - show skipped status
                        AddOrUpdateOperation($"skipped_{productName}", TrayIconOperation.ForSkipped(productName), forceUpdate: false);
                        _logger.LogDebug("[{ProductName}] Updated tray: product skipped (vetoed or policy=NeverAutoInstall)", productName);
                    }
                    else
                    {
                        // Product is eligible normally - show new version as available
                        var availableOperation = TrayIconOperation.ForAvailable(productName,
                            matchingUpdate.currentVersion, matchingUpdate.targetVersion);
                        AddOrUpdateOperation($"available_{productName}", availableOperation, forceUpdate: false);
                        _logger.LogDebug("[{ProductName}] Updated tray: version {Version} is available",
                            productName, matchingUpdate.targetVersion);
                    }
                }
                else
                {
                    // No new update - remove any stale 'available_' operation for this product
                    RemoveOperation($"available_{productName}");
                }
            }

            // Update tray icon with current operations overview
            UpdateTrayIconWithOperations();
            _logger.LogDebug("Tray icon updated with {Count} operations", _activeOperations.Count);
        }
        catch (Exception ex)
        {
            _logger.LogWarning(ex, "Failed to update tray icon with download status");
        }
    }

    /// <summary>
    /// Safely updates the tray icon status without throwing exceptions.
    /// </summary>
    private void SafeUpdateTrayIconStatus(TrayIconStatus status, string? productName = null, int? progress = null)
    {
        try
        {
            _trayIconService?.UpdateStatus(status, productName, progress);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to update tray icon status to {Status} for product {ProductName}", status, productName ?? "unknown");
        }
    }

    /// <summary>
    /// Adds or updates a tray icon operation with throttling to prevent excessive icon updates.
    /// </summary>
    private void AddOrUpdateOperation(string key, TrayIconOperation operation, bool forceUpdate = false)
    {
        lock (_operationsLock)
        {
            _activeOperations[key] = operation;
            
            var now = DateTimeOffset.Now;
            
            // Check if we should throttle this update
            if (forceUpdate || !_lastTrayIconUpdateTimes.TryGetValue(key, out var lastUpdate) || 
                (now - lastUpdate) >= MinimumTrayIconUpdateInterval)
            {
                _lastTrayIconUpdateTimes[key] = now;
                UpdateTrayIconWithOperations();
            }
        }
    }

    /// <summary>
    /// Removes a tray icon operation.
    /// </summary>
    private void RemoveOperation(string key)
    {
        lock (_operationsLock)
        {
            _activeOperations.Remove(key);
            _lastTrayIconUpdateTimes.Remove(key);
            UpdateTrayIconWithOperations();
        }
    }

    /// <summary>
    /// Updates tray icon with current operations.
    /// </summary>
    private void UpdateTrayIconWithOperations()
    {
        try
        {
            List<TrayIconOperation> operations;
            lock(_operationsLock)
            {
                operations = _activeOperations.Values.ToList();
            }
            
            _trayIconService?.UpdateOperations(operations);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to update tray icon with operations");
        }
    }

    /// <summary>
    /// Restores active operation states to tray icon after service restart.
    /// </summary>
    private async Task RestoreActiveOperationsAsync()
    {
        try
        {
            _logger.LogInformation("Restoring active operation states to tray icon");
            
            // 1. Restore download operations from active downloads
            foreach (var (progress, isActive) in _downloadStateManager.AllDownloads)
            {
                if (!isActive || progress.Status != DownloadOperationStatus.InProgress)
                    continue;
                    
                var operation = TrayIconOperation.ForDownloading(progress.ProductName, progress.Version, (int)(progress.ProgressRatio * 100));
                AddOrUpdateOperation($"{OperationKeyPrefix_Download}_{progress.ProductName}", operation, forceUpdate: true);
                
                _logger.LogDebug("Restored download operation: {Operation}", operation);
            }
            
            // 2. Restore installation operations from pending downloads that are ready to install
            var allPending = await _downloadStateManager.GetAllPendingDownloadsAsync();
            
            foreach (var pending in allPending)
            {
                if (pending.status.IsReadyToInstall())
                {
                    var operation = TrayIconOperation.ForInstalling(pending.productName, pending.targetVersion, null, pending.updatedAt);
                    AddOrUpdateOperation($"{OperationKeyPrefix_Install}_{pending.productName}", operation, forceUpdate: true);
                    
                    _logger.LogDebug("Restored install operation: {Operation}", operation);
                }
            }
            
            _logger.LogInformation("Restored {OperationCount} active operations to tray icon", _activeOperations.Count);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to restore active operations to tray icon");
        }
    }

    /// <summary>
    /// Cleans up obsolete operations from the tray icon.
    /// </summary>
    private async Task CleanupObsoleteOperationsAsync()
    {
        try
        {
            _logger.LogDebug("Checking for obsolete operations to clean up");
            
            var obsoleteOperations = new List<string>();
            
            lock (_operationsLock)
            {
                foreach (var kvp in _activeOperations)
                {
                    // Check download operations against active downloads
                    if (kvp.Key.StartsWith($"{OperationKeyPrefix_Download}_"))
                    {
                        var productName = kvp.Value.ProductName;
                        var isActive = _downloadStateManager.IsDownloadActive(productName);
                        
                        if (!isActive)
                        {
                            obsoleteOperations.Add(kvp.Key);
                            _logger.LogDebug("Found obsolete download operation for {ProductName}", productName);
                        }
                    }
                    // Check install operations against pending downloads
                    else if (kvp.Key.StartsWith($"{OperationKeyPrefix_Install}_"))
                    {
                        var productName = kvp.Value.ProductName;
                        
                        // Synchronous check for a running installation or any pending download indicator
                        var hasPending = InstallationLock.Instance.Holder == productName || _downloadStateManager.AllDownloads.Any(d => 
                            d.IsActive && d.Progress.ProductName == productName && 
                            d.Progress.Status == DownloadOperationStatus.InProgress);
                        
                        if (!hasPending)
                        {
                            obsoleteOperations.Add(kvp.Key);
                            _logger.LogDebug("Found obsolete install operation for {ProductName}", productName);
                        }
                    }
                }
                
                foreach (var key in obsoleteOperations)
                {
                    _activeOperations.Remove(key);
                    _lastTrayIconUpdateTimes.Remove(key);
                }
            }
            
            if (obsoleteOperations.Any())
            {
                _logger.LogInformation("Cleaned up {Count} obsolete operations", obsoleteOperations.Count);
                UpdateTrayIconWithOperations();
            }
            else
            {
                _logger.LogDebug("No obsolete operations found");
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to cleanup obsolete operations");
        }
    }

    /// <summary>
    /// Removes registrations for products that are no longer installed.
    /// </summary>
    private async Task CleanupObsoleteRegistrationsAsync()
    {
        try
        {
            _logger.LogDebug("Checking for obsolete registry entries to clean up");
            
            var registrations = await _registryManager.GetRegisteredProductsAsync();
            var productList = registrations.ToList();
            
            if (productList.Count == 0)
            {
                _logger.LogDebug("No registrations found for cleanup check");
                return;
            }
            
            _logger.LogDebug("Checking {Count} registrations for obsolete entries", productList.Count);
            
            // Use ProductCleanupService to handle the cleanup logic
            var incompatibleCount = await _cleanupService.CleanupObsoleteRegistrationsAsync();
            
            _logger.LogInformation("Registry cleanup completed");
            
            // Update tray icon if any registrations were removed or incompatible changes detected
            if (incompatibleCount > 0)
            {
                await UpdateTrayIconForVerifiedDownloadsAsync();
                _logger.LogInformation("Updated tray icon after registry cleanup (incompatible changes: {Count})", incompatibleCount);
            }
        }
        catch (Exception ex)
        {
            _logger.LogWarning(ex, "Failed to cleanup obsolete registry entries");
        }
    }

    public override void Dispose()
    {
        _cleanupTimer?.Dispose();
        _policyProvider.Dispose();
        base.Dispose();
    }

    /// <summary>
    /// Parses an operation key to extract prefix, product name, and version.
    /// </summary>
    private static bool TryParseOperationKey(
        string key,
        out string prefix,
        out string productName,
        out PartialVersion version)
    {
        prefix = string.Empty;
        productName = string.Empty;
        version = default;
        
        var prefixIndex = key.IndexOf('_');
        if (prefixIndex == -1)
            return false;
        
        prefix = key.Substring(0, prefixIndex);
        var rest = key.Substring(prefixIndex + 1);
        
        var productNameIndex = rest.IndexOf('_');
        if (productNameIndex == -1)
            return false;
        
        productName = rest.Substring(0, productNameIndex);
        var versionStr = rest.Substring(productNameIndex + 1);
        
        if (string.IsNullOrEmpty(versionStr))
            return false;
        
        if (!PartialVersion.TryParse(versionStr, out version))
            return false;
        
        return !string.IsNullOrEmpty(prefix) && !string.IsNullOrEmpty(productName);
    }
}
