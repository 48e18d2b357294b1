using Welvidex.Updater.Core;
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Utilities;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Registration;
using Welvidex.Updater.Translations;
using Microsoft.Win32;

namespace Welvidex.Updater.Service.Services
{
    /// <summary>
    /// Handles self-update registration and monitoring.
    /// Runs as a background service within Updater.Service.exe.
    /// </summary>
    class SelfUpdateManager
    {
        private readonly ILogger<SelfUpdateManager> _logger;
        private readonly IAutoStartManager _autoStartManager;
        private readonly ProductRegistrationService _registrationService;
        private readonly DownloadStateManager _downloadStateManager;
        private readonly IHostApplicationLifetime _hostLifetime;
        private readonly SelfUpdateTrigger _trigger;

        /// <summary>
        /// Monitoring interval: every 10 seconds.
        /// </summary>
        private static readonly TimeSpan InstallDirMonitorInterval = TimeSpan.FromSeconds(10);

        /// <summary>
        /// Current update detection state (survives callback invocations).
        /// </summary>
        private bool _updateDetected;

        /// <summary>
        /// Whether this service has a pending self-update.
        /// Deferred while downloads are active to avoid killing the service mid-download.
        /// </summary>
        public bool PendingSelfUpdate { get; private set; }

        public SelfUpdateManager(
            ILogger<SelfUpdateManager> logger,
            IAutoStartManager autoStartManager,
            ProductRegistrationService registrationService,
            DownloadStateManager downloadStateManager,
            IHostApplicationLifetime hostLifetime,
            ISelfUpdateNotifier trigger)
        {
            _logger = logger;
            _autoStartManager = autoStartManager;
            _registrationService = registrationService;
            _downloadStateManager = downloadStateManager;
            _hostLifetime = hostLifetime;
            _trigger = (SelfUpdateTrigger)trigger;
        }

        /// <summary>
        /// Registers Welvidex.Updater.Service.exe in the product registration table
        /// so it can receive its own updates alongside Welvidex.Updater.Desktop.exe.
        /// Skipped if the service is not in the default location or the
        /// Install Directory is not registered (update not detected).
        /// </summary>
        public async Task RegisterSelfAsync()
        {
            try
            {
                var exePath = typeof(SelfUpdateManager).Assembly.Location;
                if (string.IsNullOrEmpty(exePath))
                {
                    _logger.LogWarning(@"  Cannot determine own path — self-registration skipped.");
                    return;
                }

                if (!_autoStartManager.IsRunningFromInstallationPath(exePath))
                {
                    _logger.LogInformation(@"  Service not in default location — self-registration skipped.");
                    return;
                }

                // Check if Install Directory is registered before registering.
                if (!IsInstallDirectoryRegistered())
                {
                    _logger.LogInformation(@"  Install Directory not registered — skipping self-registration.");
                    return;
                }

                var installDir = GetInstallDirectoryServiceDllPath();
                if (string.IsNullOrEmpty(installDir) || !File.Exists(installDir))
                {
                    _logger.LogWarning(@"Service.exe not found in Install Directory ({exePath}) — registration skipped.", installDir);
                    return;
                }

                var localVersion = VersionHelper.GetFullVersionFromAssembly(typeof(SelfUpdateManager).Assembly);

                var registration = new ProductRegistration
                {
                    Name = UpdaterConstants.SELF_UPDATER_COMPONENT_NAME,
                    DisplayName = @"service",
                    Version = localVersion,
                    AnchorFilePath = installDir,
                    UpdateStrategy = UpdateStrategy.Major,
                };

                var result = await _registrationService.RegisterAsync(registration, false);

                if (result.Success)
                {
                    if (result.SelfUpdateInProgress)
                    {
                        _logger.LogInformation(@"Welvidex.Updater.Service (Installed By Update): registration recorded.", registration.Name, registration.Version);
                    }
                    else
                    {
                        _logger.LogInformation(@"Welvidex.Updater.Service (Installed By Update): registered : {version}", result.Message);
                    }
                }
                else
                {
                    _logger.LogWarning(@"Welvidex.Updater.Service (Installed By Update): registration failed: {message}", result.Message);
                }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, @"  Self-registration failed");
            }
        }

        /// <summary>
        /// Starts a background timer that monitors the Install Directory registry.
        /// When self-update is detected: triggers graceful shutdown.
        /// This timer is separate from the registration monitor loop.
        /// </summary>
        public void StartInstallDirectoryMonitor()
        {
            var exePath = typeof(SelfUpdateManager).Assembly.Location;
            if (!_autoStartManager.IsRunningFromInstallationPath(exePath))
            {
                _logger.LogInformation(@"  Service not in default location — install directory monitoring skipped.");
                return;
            }

            _trigger.Start(_ => MonitorInstallDirectory(), InstallDirMonitorInterval);
        }

        // ─── Private: Install Directory monitoring ─────────────────────

        /// <summary>
        /// Checks if Install Directory is registered with a valid path.
        /// </summary>
        private static bool IsInstallDirectoryRegistered()
        {
            var installDirPath = GetInstallDirectoryServiceExePath();
            return !string.IsNullOrEmpty(installDirPath) && File.Exists(installDirPath);
        }

        /// <summary>
        /// Gets the service.exe path from the Install Directory registry.
        /// Returns null if Install Directory is not registered.
        /// </summary>
        internal static string? GetInstallDirectoryServiceExePath()
        {
            try
            {
                using var key = Registry.LocalMachine.OpenSubKey(@"Software\Welvidex\Updater");
                return key?.GetValue(@"InstallDir") as string;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Gets the service.dll path from the Install Directory registry.
        /// Returns null if Install Directory is not registered.
        /// </summary>
        private static string? GetInstallDirectoryServiceDllPath()
        {
            var installDirPath = GetInstallDirectoryServiceExePath();
            if (string.IsNullOrEmpty(installDirPath))
                return null;

            var installDir = Path.GetDirectoryName(installDirPath);
            if (string.IsNullOrEmpty(installDir))
                return null;

            return Path.Combine(installDir, @"Welvidex.Updater.Service.exe");
        }

        /// <summary>
        /// Monitors the Install Directory registry value for changes.
        /// When a new path is detected: triggers graceful shutdown so the new version
        /// starts via Registry Run at next login.
        /// </summary>
        private void MonitorInstallDirectory()
        {
            try
            {
                var installDirPath = GetInstallDirectoryServiceExePath();

                // Install Directory removed
                if (string.IsNullOrEmpty(installDirPath))
                {
                    _logger.LogInformation(@"  Install Directory removed — triggering shutdown.");
                    _hostLifetime.StopApplication();
                    return;
                }

                // Primary Install Directory no longer exists on disk
                if (!File.Exists(installDirPath))
                {
                    _logger.LogInformation(@"Install Directory no longer exists ({path}) — triggering shutdown.", installDirPath);
                    _hostLifetime.StopApplication();
                    return;
                }

                // Check if the registered exe location has changed (self-update)
                var registeredDir = Path.GetDirectoryName(installDirPath);
                var currentDir = AppContext.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);

                if (!string.Equals(registeredDir, currentDir, StringComparison.OrdinalIgnoreCase))
                {
                    if (!_updateDetected)
                    {
                        _updateDetected = true;
                        _logger.LogInformation(@"Self-update detected — new binary installed in: {path}", registeredDir);
                    }
                    HandlePendingUpdateAsync().GetAwaiter().GetResult();
                }
                else if (_updateDetected)
                {
                    // Downgrade rollback: registry path returned to our directory.
                    // Stop the pending shutdown so we keep running.
                    _updateDetected = false;
                }
            }
            catch (Exception ex)
            {
                _logger.LogWarning(ex, @"  Install directory monitor error");
            }
        }

        /// <summary>
        /// Handles a detected self-update: if idle (no active downloads),
        /// triggers graceful shutdown; otherwise it is retried on the next check.
        /// </summary>
        private async Task HandlePendingUpdateAsync()
        {
            // Wait until all downloads are done (Completed or Queued).
            // Downloading and Installing are lost on process restart.
            if (!await IsIdleAsync())
            {
                _logger.LogDebug(@"  Update pending — waiting for all downloads to finish");
                return;
            }

            _logger.LogInformation(@"Update pending — idle, applying self-update now");
            PendingSelfUpdate = true;
            _hostLifetime.StopApplication();
        }

        /// <summary>
        /// Checks if the service is idle: no downloads in Downloading or Installing state.
        /// </summary>
        private async Task<bool> IsIdleAsync()
        {
            try
            {
                var states = await _downloadStateManager.GetAllDownloadStatesAsync();
                return !states.Any(s =>
                    s.State == DownloadState.Downloading ||
                    s.State == DownloadState.Installing);
            }
            catch (Exception ex)
            {
                _logger.LogWarning(ex, @"  Idle check failed — is not idle, ignoring check as it will be checked again later.");
                return false;
            }
        }
    }
}
