using System.Diagnostics;
using Microsoft.Data.Sqlite;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;
using Welvidex.Updater.Service.Extensions;
using Welvidex.Updater.Service.Infrastructure;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Registration;

namespace Welvidex.Tests.Service;

/// <summary>Runs alone, after the parallel tests: the in-process service's database folder is a process-wide setting.</summary>
[CollectionDefinition("Updater service in process", DisableParallelization = true)]
public class InProcessServiceCollection;

/// <summary>The update web API stand-in on 127.0.0.1:5852 serving Root/packages, and the service's database in this process.</summary>
public sealed class InProcessServiceFixture : IDisposable
{
    private readonly Process _server;
    private readonly string? _dataHome = Environment.GetEnvironmentVariable("XDG_DATA_HOME");

    public string Root { get; } = Directory.CreateTempSubdirectory("svc-skip").FullName;

    public InProcessServiceFixture()
    {
        _server = Process.Start(new ProcessStartInfo("dotnet",
            [ServiceFixture.UpdateServerPath, "--packages", Path.Combine(Root, "packages"), "--urls", "http://127.0.0.1:5852"]) { RedirectStandardOutput = true })!;

        // The database path is fixed once per process (ProductStorageDbContextFactory): under Root unless a test
        // before has fixed it; its folder is made again and pooled connections to a deleted file are dropped.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Directory.CreateDirectory(Path.Combine(Root, "data")).FullName);
        SqliteConnection.ClearAllPools();
        using var context = new ProductStorageDbContextFactory().CreateDbContext([]);
        Directory.CreateDirectory(Path.GetDirectoryName(context.Database.GetDbConnection().DataSource)!);

        using var client = new HttpClient();
        if (!ServiceFixture.Eventually(() => client.GetAsync("http://127.0.0.1:5852/packages/none/1.0.0.0/none").ContinueWith(t => t.IsCompletedSuccessfully).Result))
            throw new InvalidOperationException("The update web API stand-in did not start.");
    }

    public void Dispose()
    {
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", _dataHome);
        _server.Kill(entireProcessTree: true);
        _server.WaitForExit(10_000);
        _server.Dispose();
        try { Directory.Delete(Root, recursive: true); } catch (IOException) { }
    }
}

/// <summary>
/// Skip a version, later and never, and the policy transitions, through the service's own members, as the manager
/// page (006, WPF) calls them in the service's process; the service is built from the program's own registrations.
/// </summary>
[Collection("Updater service in process")]
public class SkipAndPolicyTests(InProcessServiceFixture server) : IClassFixture<InProcessServiceFixture>
{
    private static readonly FullVersion Installed = new(1, 0, 0, 0);
    private static readonly FullVersion Published = new(1, 0, 0, 2);

    private sealed class TestPolicyProvider : IManualUpdatePolicyProvider
    {
        public ManualUpdatePolicyMode Mode { get; private set; } = ManualUpdatePolicyMode.Allowed;

        public event EventHandler<PolicyChangedEventArgs>? PolicyChanged;

        public void Change(ManualUpdatePolicyMode mode)
        {
            var previous = Mode;
            Mode = mode;
            PolicyChanged?.Invoke(this, new PolicyChangedEventArgs(previous, mode));
        }

        public ManualUpdatePolicyMode GetCurrentPolicy() => Mode;
        public ManualUpdatePolicyMode ReadCurrentPolicyFromRegistry() => Mode;
        public void PauseWatching() { }
        public void ResumeWatching(ManualUpdatePolicyMode currentPolicy) { }
        public void Dispose() { }
    }

    private sealed class TestAutoStartManager : IAutoStartManager
    {
        public bool? Enabled { get; private set; }
        public void EnsureAutoStart() => Enabled = true;
        public void RemoveAutoStart() => Enabled = false;
        public bool IsRunningFromInstallationPath(string executablePath) => true;
    }

    private IHost NewService(TestPolicyProvider? policy = null, TestAutoStartManager? autoStart = null)
    {
        var builder = Host.CreateApplicationBuilder();
        builder.Configuration["WebApiClient:BaseUrl"] = "http://127.0.0.1:5852/api/updates/";
        builder.Services.AddSingleton(new StartupOptions([]));
        builder.Services.AddUpdaterDatabases();
        builder.Services.AddUpdaterServices(builder.Configuration);
        if (policy is not null)
            builder.Services.AddSingleton<IManualUpdatePolicyProvider>(policy);
        if (autoStart is not null)
            builder.Services.AddSingleton<IAutoStartManager>(autoStart);
        return builder.Build();
    }

    /// <summary>Publishes <see cref="Published"/> of the product and registers <see cref="Installed"/>, checked an hour ago.</summary>
    private async Task RegisterWithUpdateAsync(IHost host, string product)
    {
        var folder = Directory.CreateDirectory(Path.Combine(server.Root, "packages", product, Published.ToString())).FullName;
        File.WriteAllBytes(Path.Combine(folder, product + ".msi"), new byte[2000]);
        var anchor = Path.Combine(server.Root, product + ".exe");
        File.WriteAllText(anchor, "installed");
        await host.Services.GetRequiredService<ProductRegistryManager>().RegisterProductAsync(new ProductRegistration
        {
            Name = product, Version = Installed, AnchorFilePath = anchor, LastChecked = DateTimeOffset.Now.AddHours(-1),
        });
    }

    private static async Task<DownloadState?> DownloadStateAsync(IHost host, string product) =>
        (await host.Services.GetRequiredService<DownloadStateManager>().GetDownloadStateAsync(product, Installed))?.State;

    private static async Task<DateTimeOffset> LastCheckedAsync(IHost host, string product) =>
        (await host.Services.GetRequiredService<ProductRegistryManager>().GetRegisteredProductsAsync()).Single(p => p.Name == product).LastChecked;

    [Fact]
    public async Task SkipLaterAndNeverKeepAnAvailableUpdateFromBeingDownloaded()
    {
        using (var first = NewService())
        {
            foreach (var product in new[] { "SkipIt", "LaterIt", "NeverIt" })
                await RegisterWithUpdateAsync(first, product);
            Assert.True(await first.Services.GetRequiredService<UpdaterBackgroundService>().ForceUpdateCheckAsync());
            // As under an approval policy: the update is offered, not downloaded.
            var states = first.Services.GetRequiredService<DownloadStateManager>();
            await states.ConvertToAvailableUpdateAsync((await states.GetDownloadStateAsync("SkipIt", Installed))!);
        }

        using var host = NewService();
        var updater = host.Services.GetRequiredService<UpdaterBackgroundService>();
        await updater.SkipBuildAsync("SkipIt", Installed, Published);
        await updater.DeferUpdateAsync("LaterIt", Installed, Published);
        await updater.NeverUpdateProductAsync("NeverIt", Installed);
        var neverChecked = await LastCheckedAsync(host, "NeverIt");

        Assert.True(await updater.ForceUpdateCheckAsync());

        Assert.Equal(DownloadState.AvailableUpdate, await DownloadStateAsync(host, "SkipIt"));
        Assert.Null(await DownloadStateAsync(host, "LaterIt"));
        Assert.Null(await DownloadStateAsync(host, "NeverIt"));
        Assert.Equal(neverChecked, await LastCheckedAsync(host, "NeverIt"));
        var preferences = host.Services.GetRequiredService<IUpdateSkipPreferenceManager>();
        var deferral = (await preferences.GetAllPreferencesForProductAsync("LaterIt")).Single();
        Assert.Equal(SkipType.DeferUntilTime, deferral.SkipType);
        Assert.InRange(deferral.DeferUntil!.Value - DateTimeOffset.UtcNow, TimeSpan.FromHours(23.9), TimeSpan.FromHours(24));

        // An expired deferral lifts itself at the next check.
        deferral.DeferUntil = DateTimeOffset.UtcNow.AddMinutes(-1);
        await preferences.SaveSkipPreferenceAsync(deferral);
        Assert.False(await preferences.ShouldSkipUpdateAsync("LaterIt", Installed, Published));
        Assert.Empty(await preferences.GetAllPreferencesForProductAsync("LaterIt"));
    }

    [Fact]
    public async Task NeverForTheProductWinsOverItsOtherPreferences()
    {
        using var host = NewService();
        var preferences = host.Services.GetRequiredService<IUpdateSkipPreferenceManager>();
        await preferences.SaveSkipPreferenceAsync(new UpdateSkipPreference
        {
            ProductName = "Both", CurrentVersion = Installed, TargetVersion = Published, SkipType = SkipType.DeferUntilTime,
            DeferUntil = DateTimeOffset.UtcNow.AddMinutes(-1),
        });
        await host.Services.GetRequiredService<UpdaterBackgroundService>().NeverUpdateProductAsync("Both", Installed);

        Assert.True(await preferences.ShouldSkipUpdateAsync("Both", Installed, Published));
    }

    [Fact]
    public async Task PolicyChangesGoThroughTheTransitionHandler()
    {
        var policy = new TestPolicyProvider();
        var autoStart = new TestAutoStartManager();
        using var host = NewService(policy, autoStart);
        await RegisterWithUpdateAsync(host, "Governed");
        Assert.True(await host.Services.GetRequiredService<UpdaterBackgroundService>().ForceUpdateCheckAsync());
        Assert.Equal(DownloadState.Verified, await DownloadStateAsync(host, "Governed"));

        // Blocked: no auto-start, downloads removed.
        policy.Change(ManualUpdatePolicyMode.ViewOnly);
        Assert.True(ServiceFixture.Eventually(() => autoStart.Enabled == false && DownloadStateAsync(host, "Governed").Result is null));

        // Allowed again: auto-start back and a forced re-check, past the daily gate, downloads the update again.
        policy.Change(ManualUpdatePolicyMode.Allowed);
        Assert.True(ServiceFixture.Eventually(() => autoStart.Enabled == true && DownloadStateAsync(host, "Governed").Result == DownloadState.Verified));
    }
}

/// <summary>The service with the update web API stand-in on 127.0.0.1:5851.</summary>
public sealed class CleanupServiceFixture() : ServiceFixture(5851);

/// <summary>Cleanup against the running service: at start it cleans up what belongs to a product whose anchor file is gone.</summary>
[Collection("Updater service")]
public class CleanupTests(CleanupServiceFixture service) : IClassFixture<CleanupServiceFixture>
{
    [Fact]
    public void ARegistrationWhoseAnchorIsGoneIsCleanedUpWithItsDownloadAndPreferences()
    {
        Directory.CreateDirectory(Path.Combine(service.PackagesDir, "Gone", "5.0.0.2"));
        File.WriteAllText(Path.Combine(service.PackagesDir, "Gone", "5.0.0.2", "Gone.msi"), "package");
        var anchor = Path.Combine(service.Root, "Gone.exe");
        File.WriteAllText(anchor, "installed");
        Assert.Equal(0, service.RunCli("register", "--name", "Gone", "--version", "5.0.0.1", "--anchor", anchor));
        Assert.True(ServiceFixture.Eventually(() => service.Query("SELECT FilePath FROM DownloadStates WHERE ProductName = 'Gone'").Count == 1));
        var download = (string)service.Query("SELECT FilePath FROM DownloadStates WHERE ProductName = 'Gone'").Single()[0];
        service.Query("INSERT INTO UpdateSkipPreferences (ProductName, CurrentVersion, TargetVersion, SkipType, CreatedAt) VALUES ('Gone', '5.0.0', '5.0.0.2', 2, '2026-01-01')");

        File.Delete(anchor);
        service.Restart();

        Assert.True(ServiceFixture.Eventually(() => service.Products().All(p => p.Name != "Gone")));
        Assert.Empty(service.Query("SELECT * FROM DownloadStates WHERE ProductName = 'Gone'"));
        Assert.Empty(service.Query("SELECT * FROM UpdateSkipPreferences WHERE ProductName = 'Gone'"));
        Assert.False(File.Exists(download));
    }
}
