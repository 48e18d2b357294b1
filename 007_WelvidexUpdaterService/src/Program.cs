/*
 * Runs the updater as a hosted process. Unless the arguments mark shadow mode, control passes to
 * ShadowCopyLauncher and its exit code is returned. Otherwise the process takes a single-instance
 * lock, then builds and runs a generic host rooted at the base directory until the host stops.
 * After shutdown it reads the self-update and tray window state. If an update is pending, it
 * releases the lock and starts the installed executable, passing its own process id.
 */
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Gui.Services;
using Welvidex.Updater.Service.Extensions;
using Welvidex.Updater.Service.Infrastructure;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.DependencyInjection.Extensions;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Options;
using Microsoft.Win32;
using System.Diagnostics;

namespace Welvidex.Updater.Service;

internal class Program
{
    private const string ServiceName = "Welvidex Updater Service";

    internal static int Main(string[] args)
    {
        // The factory is created before the host so the launcher and startup failures can be
        // logged; the outer finally disposes it on every return path.
        ILoggerFactory loggerFactory = LoggerFactory.Create(builder => builder.AddUpdaterProviders());

        try
        {
            var logger = loggerFactory.CreateLogger<Program>();

            if (!ShadowCopyLauncher.IsShadowMode(args))
            {
                logger.LogInformation(UpdaterService.IsNotInstalled);
                return ShadowCopyLauncher.RunLauncher(logger);
            }

            using var singleInstance = new SingleInstanceManager(loggerFactory.CreateLogger<SingleInstanceManager>());

            bool shouldRestart = false;
            bool showManager = false;
            try
            {
                // A second copy logs the mutex name and exits with code 1 without building the
                // host.
                if (!singleInstance.TryAcquire())
                {
                    logger.LogError(UpdaterService.AlreadyRunning, ServiceName, SingleInstanceManager.GetMutexName());
                    return 1;
                }

                var builder = Host.CreateApplicationBuilder(new HostApplicationBuilderSettings { Args = args, ContentRootPath = AppContext.BaseDirectory });
                builder.Services.AddSingleton(new StartupOptions(args));

                ConfigureServices(builder);

                var host = builder.Build();

                // Both services are resolved before Run so their state can still be read after the
                // host stops; the tray service is optional and may be null.
                var autoUpdate = host.Services.GetRequiredService<SelfUpdateManager>();
                var statusWindowService = host.Services.GetService<ITrayIconService>();

                host.Run();

                // Comparing with true treats a null service as false.
                shouldRestart = autoUpdate?.PendingSelfUpdate == true;
                showManager = statusWindowService?.IsManagerWindowOpen == true;
            }
            catch (HostAbortedException)
            {
            }
            catch (Exception ex)
            {
                logger.LogCritical(ex, UpdaterService.InitFailed, ServiceName);
                return 1;
            }


            if (shouldRestart)
            {
                // The lock is released before the replacement process starts, so it does not find
                // this instance still holding it.
                singleInstance.Release();
                RestartWithUpdatedFiles(logger, showManager);
            }

            return 0;
        }
        finally
        {
            loggerFactory?.Dispose();
        }
    }

    private static void RestartWithUpdatedFiles(ILogger logger, bool showManager)
    {
        try
        {
            var exePath = SelfUpdateManager.GetInstallDirectoryServiceExePath();
            if (string.IsNullOrEmpty(exePath) || !File.Exists(exePath))
            {
                logger.LogError(UpdaterService.InvalidInstallPath);
                return;
            }

            var pid = Environment.ProcessId;
            // With process id 4242, the arguments are the wait flag followed by 4242, plus the
            // manager flag when the window was open.
            var restartArguments = showManager
                ? $"{ShadowCopyLauncher.WaitPidFlag} {pid} {ShadowCopyLauncher.ShowManagerFlag}"
                : $"{ShadowCopyLauncher.WaitPidFlag} {pid}";

            logger.LogInformation(UpdaterService.RestartingApp, restartArguments);

            // Starts the executable directly, without the shell and without a console window.
            var startInfo = new ProcessStartInfo
                                {
                                    FileName = exePath,
                                    Arguments = restartArguments,
                                    UseShellExecute = false,
                                    CreateNoWindow = true
                                };

            using var process = Process.Start(startInfo);
            if (process != null)
            {
                logger.LogInformation(UpdaterService.RestartInitiated, process.Id);
            }
        }
        catch (Exception ex)
        {
            // Failures are only logged; Main still returns 0.
            logger.LogError(ex, UpdaterService.RestartFailed);
        }
    }

    private static void ConfigureServices(HostApplicationBuilder builder)
    {
        builder.Services.AddUpdaterDatabases();
        builder.Services.AddUpdaterServices(builder.Configuration);
        builder.Services.AddUpdaterHostedService();
        builder.AddUpdaterLogging();
    }
}
