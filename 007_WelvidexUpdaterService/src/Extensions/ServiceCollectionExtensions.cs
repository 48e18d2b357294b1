/*
 * Sets up the updater's dependency injection container. It registers two EF Core databases, bound
 * and validated web API options, platform services chosen by whether the process is elevated,
 * request handlers, application singletons, and two named HttpClients. For elevated processes it
 * also registers the tray icon and the manager window factory. Several interfaces are forwarded to
 * one concrete singleton, so every consumer of those interfaces shares the same instance.
 * AddUpdaterHostedService resolves UpdaterBackgroundService, which only AddUpdaterServices
 * registers, so both must be called before the host is built.
 */
using System.Net;
using System.Security.Cryptography.X509Certificates;
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Security;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Gui.Navigator;
using Welvidex.Updater.Gui.Pages;
using Welvidex.Updater.Gui.Services;
using Welvidex.Updater.Gui.TrayIcon;
using Welvidex.Updater.Gui.ViewModels;
using Welvidex.Updater.Service.Configuration;
using Welvidex.Updater.Service.Data;
using Welvidex.Updater.Service.Interfaces;
using Welvidex.Updater.Service.Infrastructure;
using Welvidex.Updater.Service.Networking;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Installation;
using Welvidex.Updater.Service.Services.Registration;
using Welvidex.Updater.Service.Services.Requests;
using Welvidex.Updater.Service.Utilities;
using Welvidex.Updater.Translations;
using Welvidex.Updater.Translations.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Options;

namespace Welvidex.Updater.Service.Extensions;

/// <summary>
/// Extension methods for configuring Updater services in the dependency injection container.
/// </summary>
internal static class ServiceCollectionExtensions
{
    /// <summary>
    /// Registers the translation and product storage databases.
    /// The product storage database is created immediately.
    /// </summary>
    public static IServiceCollection AddUpdaterDatabases(this IServiceCollection services)
    {
        // The mapper and translator singletons capture this factory instance and receive a
        // delegate that creates a fresh TranslationDbContext per call. This keeps them independent
        // of the scoped context registered next, which only DI scopes can hand out.
        var translationsFactory = new CoreTranslationDbContextFactory();
        services.AddDbContext<TranslationDbContext>(options =>
                CoreTranslationDbContextFactory.ApplyOptions(options),
            contextLifetime: ServiceLifetime.Scoped,
            optionsLifetime: ServiceLifetime.Scoped);
        services.AddSingleton(sp =>
        {
            return new CultureToLanguageMapper(() => translationsFactory.CreateDbContext([]));
        });
        services.AddSingleton<ITranslator>(sp =>
        {
            var mapper = sp.GetRequiredService<CultureToLanguageMapper>();
            // The translator receives the CultureToLanguageMapper singleton, so mapping and
            // translation share one mapper instance.
            return new MultiLanguageEfTranslator(() => translationsFactory.CreateDbContext([]), mapper);
        });

        // This factory instance is used only for the schema check below; the container's own
        // ProductStorageDbContextFactory is a separate singleton registered in
        // AddApplicationServices.
        var productStorageFactory = new ProductStorageDbContextFactory();
        services.AddDbContext<ProductStorageDbContext>(options =>
            ProductStorageDbContextFactory.ApplyOptions(options),
            contextLifetime: ServiceLifetime.Scoped,
            optionsLifetime: ServiceLifetime.Scoped);

        // Ensure the product storage database and all tables exist.
        using var productStorageContext = productStorageFactory.CreateDbContext([]);
        // Runs synchronously while services are being registered, before the container exists.
        // EnsureCreated creates the database and tables only when the database is absent and
        // leaves an existing database's schema unchanged. Any exception propagates out of
        // AddUpdaterDatabases and aborts startup.
        productStorageContext.Database.EnsureCreated();

        return services;
    }

    /// <summary>
    /// Registers application services required by the Updater service.
    /// </summary>
    public static IServiceCollection AddUpdaterServices(this IServiceCollection services, IConfiguration configuration)
    {
        services.AddUpdaterOptions(configuration);
        services.AddPlatformServices();
        services.AddRequestHandlers();
        services.AddApplicationServices();

        return services;
    }

    /// <summary>
    /// Registers the updater background hosted service.
    /// </summary>
    public static IServiceCollection AddUpdaterHostedService(this IServiceCollection services)
    {
        // The host runs the same UpdaterBackgroundService singleton that IUpdaterService forwards
        // to. Without this factory, the hosted service registration would build a second instance.
        services.AddHostedService(sp => sp.GetRequiredService<UpdaterBackgroundService>());
        return services;
    }

    private static IServiceCollection AddUpdaterOptions(this IServiceCollection services, IConfiguration configuration)
    {
        services.Configure<WebApiClientOptions>(configuration.GetSection(WebApiClientOptions.SectionName));
        // Data annotations on WebApiClientOptions are validated when the host starts, so invalid
        // configuration stops startup instead of surfacing at the first API call.
        services.AddOptionsWithValidateOnStart<WebApiClientOptions>()
            .Bind(configuration.GetSection(WebApiClientOptions.SectionName))
            .ValidateDataAnnotations()
            .ValidateOnStart();
        return services;
    }

    private static IServiceCollection AddPlatformServices(this IServiceCollection services)
    {
        services.AddSingleton<IProductStorageProvider, SqliteProductStorageProvider>();

        // Elevation is checked once at registration, so the chosen implementations stay fixed for
        // the life of the process. A non-elevated process gets the NoOp auto-start and manual
        // update policy variants.
        if (AdminHelper.IsAdministrator())
        {
            services.AddSingleton<IAutoStartManager, WindowsAutoStartManager>();
            services.AddSingleton<IManualUpdatePolicyProvider, ManualUpdatePolicyProvider>();
        }
        else
        {
            services.AddSingleton<IAutoStartManager, NoOpAutoStartManager>();
            services.AddSingleton<IManualUpdatePolicyProvider, NoOpManualUpdatePolicyProvider>();
        }

        return services;
    }

    private static IServiceCollection AddRequestHandlers(this IServiceCollection services)
    {
        // The handlers and the dispatcher are singletons, so any state they hold lasts for the
        // whole process.
        services.AddSingleton<RegisterProductHandler>();
        services.AddSingleton<UnregisterProductHandler>();
        services.AddSingleton<NotifySelfUpdateHandler>();
        services.AddSingleton<ShowManagerHandler>();
        services.AddSingleton<RequestDispatcher>();
        return services;
    }

    private static IServiceCollection AddApplicationServices(this IServiceCollection services)
    {
        services.AddSingleton<ISelfUpdateNotifier, SelfUpdateTrigger>();
        services.AddSingleton<ProductRegistrationService>();
        services.AddSingleton<SelfUpdateManager>();
        services.AddSingleton<UpdaterBackgroundService>();
        // IUpdaterService forwards to the concrete singleton, so tray callbacks, the manager view
        // model and the hosted service all talk to one updater instance.
        services.AddSingleton<IUpdaterService>(sp => sp.GetRequiredService<UpdaterBackgroundService>());
        services.AddSingleton<NamedPipeServer>();
        services.AddSingleton<ProductRegistryManager>();
        services.AddSingleton<DownloadStateManager>();
        services.AddSingleton<ProductStorageDbContextFactory>();
        services.AddSingleton<DownloadProgressTracker>();
        // Forwarded like IUpdaterService, so the interface and the concrete tracker resolve to the
        // same object and share progress state.
        services.AddSingleton<IDownloadProgressTracker>(sp => sp.GetRequiredService<DownloadProgressTracker>());
        services.AddSingleton<IUserSettingsProvider, UserSettingsProvider>();
        services.AddSingleton<IUpdateSkipPreferenceManager, UpdateSkipPreferenceManager>();
        services.AddSingleton<UpdateDownloadManager>();
        services.AddSingleton<IUpdateDownloadManager>(sp => sp.GetRequiredService<UpdateDownloadManager>());
        services.AddSingleton<IProcessStarter, ProcessStarter>();
        services.AddSingleton<UpdateInstallationManager>();
        services.AddSingleton<ProductCleanupService>();
        services.AddSingleton<IInstallerSignatureVerifier, InstallerSignatureVerifier>();

        // Named HttpClient for the web API server.
        services.AddHttpClient(WebApiClientOptions.HttpClientServerName, (sp, client) =>
        {
            var options = sp.GetRequiredService<IOptions<WebApiClientOptions>>().Value;
            // The check only logs a warning; plain HTTP is still accepted and the client is
            // configured as usual.
            if (!options.BaseUrl.StartsWith("https", StringComparison.OrdinalIgnoreCase))
            {
                var logger = sp.GetRequiredService<ILogger<WebApiClientService>>();
                logger.LogWarning(
                    "WebApiClient is using non-HTTPS traffic to {BaseUri}. Authentication credentials exchanged with the API client will be visible and easy to steal on open networks.",
                    options.BaseUrl);
            }

            // new Uri throws if BaseUrl is not an absolute URI. This happens each time the named
            // client is created, not at startup.
            client.BaseAddress = new Uri(options.BaseUrl);
            // The API key header is added to every request made with this client.
            client.DefaultRequestHeaders.Add(WebApiClientOptions.ApiKeyHeaderName, options.ApiKey);
            client.Timeout = TimeSpan.FromSeconds(options.TimeoutSeconds);
        })
        .ConfigurePrimaryHttpMessageHandler(sp =>
        {
            var options = sp.GetRequiredService<IOptions<WebApiClientOptions>>().Value;
            // Half of the overall timeout is allowed for connecting, and dividing by 2.0 keeps
            // fractions. For example, TimeoutSeconds 30 gives 15 seconds and 5 gives 2.5 seconds.
            var connectTimeout = TimeSpan.FromSeconds(options.TimeoutSeconds / 2.0);
            var connector = new HappyEyeballsConnector(sp.GetRequiredService<ILogger<HappyEyeballsConnector>>(), connectTimeout);
            // ConnectCallback replaces the handler's default socket connect, so the connector
            // decides how addresses are tried within connectTimeout.
            var handler = new SocketsHttpHandler
            {
                ConnectCallback = connector.ConnectAsync
            };
            handler.SslOptions.CertificateRevocationCheckMode = X509RevocationMode.Online;
            // Only the API client decompresses responses. The download client leaves this unset,
            // so downloaded bytes arrive exactly as the server sent them.
            handler.AutomaticDecompression = DecompressionMethods.GZip | DecompressionMethods.Deflate;
            return handler;
        });

        // Named HttpClient — no hardcoded BaseAddress (URL is per-request).
        services.AddHttpClient(WebApiClientOptions.HttpClientDownloadName, (_, client) =>
        {
            // The infinite timeout lets large downloads run past HttpClient's default 100-second
            // limit. Aborting a download therefore depends on cancellation tokens, while only
            // connecting is capped at 15 seconds below.
            client.Timeout = Timeout.InfiniteTimeSpan;
        })
        .ConfigurePrimaryHttpMessageHandler(sp =>
        {
            var logger = sp.GetRequiredService<ILogger<HappyEyeballsConnector>>();
            var connectTimeout = TimeSpan.FromSeconds(15);
            var connector = new HappyEyeballsConnector(logger, connectTimeout);
            var handler = new SocketsHttpHandler
            {
                ConnectCallback = connector.ConnectAsync
            };
            // Both clients check certificate revocation online for the server certificate.
            handler.SslOptions.CertificateRevocationCheckMode = X509RevocationMode.Online;
            return handler;
        });

        // Tray, notification and window factory services are registered only for elevated
        // processes. Non-elevated processes get no TrayIconManager, ITrayIconService or
        // INotificationService registrations.
        if (AdminHelper.IsAdministrator())
        {
            services.AddTrayIconServices();
        }

        return services;
    }

    private static IServiceCollection AddTrayIconServices(this IServiceCollection services)
    {
        // Each delegate passed to TrayIconManager resolves IUpdaterService when it is invoked, not
        // when the manager is constructed.
        services.AddSingleton(sp =>
        {
            var translator = sp.GetRequiredService<ITranslator>();
            var windowFactory = sp.GetRequiredService<Func<NavigatorWindow>>();
            return new TrayIconManager(
                translator,
                windowFactory,
                () => sp.GetRequiredService<IUpdaterService>().CanExitSafely(),
                () => _ = Task.Run(async () =>
                {
                    // Runs on the thread pool, detached from the tray caller. StopApplication is
                    // called only after RequestExitAsync completes. A failure leaves the
                    // application running and is logged, since the discarded task would otherwise
                    // hide the exception.
                    try
                    {
                        await sp.GetRequiredService<IUpdaterService>().RequestExitAsync();
                        sp.GetRequiredService<IHostApplicationLifetime>().StopApplication();
                    }
                    catch (Exception ex)
                    {
                        sp.GetRequiredService<ILogger<TrayIconManager>>().LogError(ex, "Exit requested from the tray icon failed.");
                    }
                }),
                () => _ = Task.Run(async () =>
                {
                    // Follows the same fire-and-forget pattern as exit, so the tray caller never
                    // waits for the update check and failures are only logged.
                    try
                    {
                        await sp.GetRequiredService<IUpdaterService>().ForceUpdateCheckAsync();
                    }
                    catch (Exception ex)
                    {
                        sp.GetRequiredService<ILogger<TrayIconManager>>().LogError(ex, "Update check requested from the tray icon failed.");
                    }
                }));
        });
        services.AddSingleton<ITrayIconService>(sp => sp.GetRequiredService<TrayIconManager>());
        services.AddSingleton<INotificationService>(sp =>
        {
            var logger = sp.GetRequiredService<ILogger<WindowsTrayNotificationService>>();
            // TrayIconManager is resolved lazily with GetService, so building the notification
            // service does not construct the tray manager. If it resolves to null, the show-window
            // action does nothing.
            return new WindowsTrayNotificationService(
                logger,
                () => sp.GetService<TrayIconManager>(),
                () => { var m = sp.GetService<TrayIconManager>(); if (m is not null) m.ShowManagerWindow(); });
        });

        // The factory itself is a singleton, but each call builds a new page, view model and
        // window. Its dependencies are resolved from the root provider, so they are the shared
        // singletons.
        services.AddSingleton<Func<NavigatorWindow>>(sp =>
        {
            return () =>
            {
                var logger = sp.GetRequiredService<ILogger<ManagerHomePageViewModel>>();
                var translator = sp.GetRequiredService<ITranslator>();
                var storageProvider = sp.GetRequiredService<IProductStorageProvider>();
                var skipPreferenceManager = sp.GetRequiredService<IUpdateSkipPreferenceManager>();
                var downloadProgressTracker = sp.GetRequiredService<IDownloadProgressTracker>();
                var userSettingsProvider = sp.GetRequiredService<IUserSettingsProvider>();
                var updaterService = sp.GetRequiredService<IUpdaterService>();
                var policyProvider = sp.GetRequiredService<IManualUpdatePolicyProvider>();

                var managerHomePage = new ManagerHomePage();
                var viewModel = new ManagerHomePageViewModel(
                    logger,
                    translator,
                    storageProvider,
                    skipPreferenceManager,
                    downloadProgressTracker,
                    userSettingsProvider,
                    updaterService,
                    policyProvider);

                // The builder receives the root provider for any further resolution and uses the
                // translator for the title key.
                return new NavigatorWindowBuilder(translator, sp)
                    .WithTitleKey(UpdaterConstants.WindowTitleKey)
                    .WithStartPage(managerHomePage, viewModel)
                    .Build();
            };
        });

        return services;
    }
}
