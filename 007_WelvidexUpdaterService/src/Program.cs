using Welvidex.Updater.Core.Services;
using Welvidex.Updater.Core.Database.Services;
using Welvidex.Updater.Core.Database.Interfaces;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Gui.Services;
using Welvidex.Updater.Service.Helpers;
using Welvidex.Updater.Service.Infrastructure;
using Welvidex.Updater.Service.Options;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Service.Ui;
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
        ILoggerFactory loggerFactory = LoggerFactory.Create(builder => LoggingConfigurator.t(builder));

        try
        {
            var logger = loggerFactory.CreateLogger<Program>();

            if (!CapabilityHelper.IsInstalled(args))
            {
                logger.LogInformation(UpdaterService.IsNotInstalled);
                return MachineHelper.StopRestartMachine(logger);
            }

            using var singleInstance = new SingleInstanceManager(loggerFactory.CreateLogger<SingleInstanceManager>());

            bool shouldRestart = false;
            bool showManager = false;
            try
            {
                if (!singleInstance.SetOrBringToForeground())
                {
                    logger.LogError(UpdaterService.AlreadyRunning, ServiceName, SharedInstanceHolder28.t());
                    return 1;
                }

                var builder = Host.CreateApplicationBuilder(args);
                builder.Services.AddSingleton(StartupOptions.Create(args));

                ConfigureServices(builder);

                var host = builder.Build();

                var autoUpdate = host.Services.GetRequiredService<SelfUpdateManager>();
                var statusWindowService = host.Services.GetService<ITrayIconService>();

                host.Run();

                shouldRestart = autoUpdate?.IsUpdateApplied == true;
                showManager = statusWindowService?.IsManagerVisible == true;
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
                singleInstance.ReleaseToRestart();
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
            using var key = Registry.LocalMachine.OpenSubKey(UpdaterApp.RegistryPath);
            var exePath = key?.GetValue(UpdaterApp.RegValueInstallDir) as string;
            if (string.IsNullOrEmpty(exePath) || !File.Exists(exePath))
            {
                logger.LogError(UpdaterService.InvalidInstallPath);
                return;
            }

            var pid = Environment.ProcessId;
            var loadingExe = showManager ? $"-loading {pid} -manager" : $"-loading {pid}";

            logger.LogInformation(UpdaterService.RestartingApp, loadingExe);

            var startInfo = new ProcessStartInfo
                                {
                                    FileName = exePath,
                                    Arguments = loadingExe,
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
            logger.LogError(ex, UpdaterService.RestartFailed);
        }
    }

    private static void ConfigureServices(HostApplicationBuilder builder)
    {
        MachineHelper.ConfigureHostServices(builder.Services);
        OptionsRegistrar.t(builder.Services, builder.Configuration);
        LoggingRegistrar.t(builder.Services);
        HostedServicesRegistrar.t(builder);
    }
}
