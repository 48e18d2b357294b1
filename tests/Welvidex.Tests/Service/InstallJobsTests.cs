using System.Diagnostics;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging.Abstractions;
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;
using Welvidex.Updater.Service.Interfaces;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Installation;
using Welvidex.Updater.Service.Services.Operations;
using Welvidex.Updater.Service.Services.Registration;
using Welvidex.Updater.Service.Utilities;
using Welvidex.Updater.Translations;

namespace Welvidex.Tests.Service;

/// <summary>
/// Installing a downloaded update and self-update in this process: installers run through a recording
/// process starter with scripted exit codes, download states in a private product database.
/// </summary>
public sealed class InstallJobsTests : IDisposable
{
    private static readonly FullVersion Old = new(1, 0, 0, 1);
    private static readonly FullVersion New = new(1, 0, 0, 2);

    private sealed class RecordingProcessStarter(params int?[] exitCodes) : IProcessStarter
    {
        private readonly Queue<int?> _exitCodes = new(exitCodes);

        public List<ProcessStartInfo> Started { get; } = [];

        public Task<int?> StartAndWaitAsync(ProcessStartInfo startInfo, CancellationToken cancellationToken = default)
        {
            Started.Add(startInfo);
            return Task.FromResult(_exitCodes.Dequeue());
        }
    }

    private sealed class DefaultTextTranslator : ITranslator
    {
        public void StaticTranslateString(string defaultTranslation, ref string translatedString) => translatedString = defaultTranslation;

        public void StaticTranslateStringFromMdb(string defaultTranslation, string automationString, long translatorId, ref string translatedString) =>
            translatedString = defaultTranslation;
    }

    private sealed class PrivateDatabase(string path) : ProductStorageDbContextFactory
    {
        public override ProductStorageDbContext CreateDbContext(string[] args) =>
            new(new DbContextOptionsBuilder<ProductStorageDbContext>().UseSqlite($"Data Source={path};Pooling=False").Options);
    }

    private readonly string _root = Directory.CreateTempSubdirectory("svc-install").FullName;
    private readonly PrivateDatabase _database;
    private readonly DownloadStateManager _states;
    private readonly ProductRegistryManager _registrations = new(NullLogger<ProductRegistryManager>.Instance,
        new InMemoryStorageProvider(), new NoOpAutoStartManager(NullLogger<NoOpAutoStartManager>.Instance));

    public InstallJobsTests()
    {
        _database = new PrivateDatabase(Path.Combine(_root, "products.adb"));
        using (var context = _database.CreateDbContext([]))
            context.Database.EnsureCreated();
        _states = new DownloadStateManager(NullLogger<DownloadStateManager>.Instance, _database);
    }

    /// <summary>The product registered at <see cref="Old"/>, its verified download of <see cref="New"/> in <paramref name="file"/>.</summary>
    private async Task<(UpdateInstallationManager Manager, string Installer)> DownloadedAsync(string product, string file, IProcessStarter starter)
    {
        var anchor = Path.Combine(_root, product + ".dll");
        File.WriteAllText(anchor, product);
        await _registrations.RegisterProductAsync(new ProductRegistration { Name = product, Version = Old, AnchorFilePath = anchor });
        var installer = Path.Combine(_root, file);
        File.WriteAllText(installer, "installer");
        await _states.SaveDownloadStateAsync(new DownloadStateInfo
        {
            ProductName = product, CurrentVersion = Old, TargetVersion = New, FilePath = installer, State = DownloadState.Verified,
        });

        var translator = new DefaultTextTranslator();
        var verifier = new InstallerSignatureVerifier(NullLogger<InstallerSignatureVerifier>.Instance);
        var downloads = new UpdateDownloadManager(NullLogger<UpdateDownloadManager>.Instance, _states, null!, new DownloadProgressTracker(),
            new UserSettingsProvider(NullLogger<UserSettingsProvider>.Instance, _database), translator, verifier, downloadsPath: _root);
        var registration = new ProductRegistrationService(NullLogger<ProductRegistrationService>.Instance, _registrations, downloads,
            new UpdateSkipPreferenceManager(NullLogger<UpdateSkipPreferenceManager>.Instance, _database), new DownloadProgressTracker(),
            translator, new SelfUpdateTrigger(NullLogger<SelfUpdateTrigger>.Instance), verifier);
        return (new UpdateInstallationManager(NullLogger<UpdateInstallationManager>.Instance, downloads, _states, starter,
            _registrations, registration, translator), installer);
    }

    private async Task<FullVersion?> RegisteredVersionAsync(string product) =>
        (await _registrations.GetRegisteredProductsAsync()).SingleOrDefault(r => r.Name == product)?.Version;

    [Fact]
    public async Task ADownloadedMsiIsInstalledThroughMsiexecAndTheNewVersionRegistered()
    {
        var starter = new RecordingProcessStarter(0);
        var (manager, installer) = await DownloadedAsync("Demo", "Demo1.0.0.2.msi", starter);

        var result = await manager.InstallUpdateFromPendingAsync((await _states.GetPendingDownloadAsync("Demo"))!.Value);
        await InstallationLock.Instance.ReleaseAsync();

        Assert.Equal(UpdateStatus.Installed, result.Status);
        Assert.Equal("cmd.exe", Assert.Single(starter.Started).FileName);
        Assert.Equal(New, await RegisteredVersionAsync("Demo"));
        Assert.Null(await _states.GetDownloadStateAsync("Demo", Old));
        Assert.False(File.Exists(installer));
    }

    [Fact]
    public async Task TheUpdatersOwnExeStartsPassiveAndFallsBackToInteractive()
    {
        var starter = new RecordingProcessStarter(1603, 0);
        var (manager, installer) = await DownloadedAsync(UpdaterConstants.SELF_UPDATER_COMPONENT_NAME, "setup.exe", starter);

        var result = await manager.InstallUpdateAsync(UpdaterConstants.SELF_UPDATER_COMPONENT_NAME, Old, New);

        Assert.Equal(UpdateStatus.Installed, result.Status);
        Assert.All(starter.Started, s => Assert.Equal(installer, s.FileName));
        Assert.Equal(["/passive /norestart", ""], starter.Started.Select(s => s.Arguments));
        Assert.Equal(New, await RegisteredVersionAsync(UpdaterConstants.SELF_UPDATER_COMPONENT_NAME));
    }

    [Fact]
    public async Task ACancelledInstallKeepsTheOldRegistration()
    {
        var (manager, _) = await DownloadedAsync("Demo", "Demo.msi", new RecordingProcessStarter(1602));

        var result = await manager.InstallUpdateAsync("Demo", Old, New);

        Assert.False(result.Success);
        Assert.Equal(UpdateStatus.Cancelled, result.Status);
        Assert.Equal(Old, await RegisteredVersionAsync("Demo"));
        Assert.Equal(DownloadState.Failed, (await _states.GetDownloadStateAsync("Demo", Old))!.State);
    }

    [Fact]
    public async Task ADownloadOfAnotherFileTypeGetsNoInstaller()
    {
        var starter = new RecordingProcessStarter();
        var (manager, _) = await DownloadedAsync("Demo", "Demo.zip", starter);

        var result = await manager.InstallUpdateAsync("Demo", Old, New);

        Assert.Equal(UpdateStatus.Failed, result.Status);
        Assert.Empty(starter.Started);
        Assert.Equal(Old, await RegisteredVersionAsync("Demo"));
        Assert.Equal(DownloadState.Failed, (await _states.GetDownloadStateAsync("Demo", Old))!.State);
    }

    [Fact]
    public async Task NoInstallerStartsWhileAnotherInstallationHoldsTheLock()
    {
        var starter = new RecordingProcessStarter(0);
        var (manager, _) = await DownloadedAsync("Demo", "Demo.exe", starter);
        Assert.True(await InstallationLock.Instance.TryAcquireAsync("Other", TimeSpan.Zero));
        try
        {
            var result = await manager.InstallUpdateUnderLockAsync("Demo", Old, New);

            Assert.Equal(UpdateStatus.LockNotAcquired, result.Status);
            Assert.Empty(starter.Started);
        }
        finally
        {
            await InstallationLock.Instance.ReleaseAsync();
        }
    }

    [Theory]
    [InlineData("Silent", new[] { 1603, 1618, 3010 }, "Installed")] // fatal: passive; busy: next; reboot needed: done
    [InlineData("Passive", new[] { 1603, 1603 }, "Failed")] // fatal with UI: interactive, then stop
    [InlineData("Silent", new[] { 1602 }, "Cancelled")] // the user cancelled: no retry
    public async Task MsiExitCodesPickTheNextStrategy(string startingStrategy, int[] exitCodes, string expected)
    {
        var start = Enum.Parse<MsiInstallationStrategy>(startingStrategy);
        var package = Path.Combine(_root, "Demo.msp");
        File.WriteAllText(package, "patch");
        var starter = new RecordingProcessStarter(exitCodes.Select(c => (int?)c).ToArray());

        var result = await new MspInstaller(package, NullLogger.Instance, starter, new DefaultTextTranslator(), start).InstallAsync();

        Assert.Equal(expected, result.Status.ToString());
        Assert.Equal(exitCodes.Length, starter.Started.Count);
    }

    private sealed class InstalledCopy : IAutoStartManager
    {
        public void EnsureAutoStart() { }

        public void RemoveAutoStart() { }

        public bool IsRunningFromInstallationPath(string executablePath) => true;
    }

    private sealed class RecordingLifetime : IHostApplicationLifetime
    {
        public ManualResetEventSlim Stopped { get; } = new();

        public CancellationToken ApplicationStarted => CancellationToken.None;

        public CancellationToken ApplicationStopping => CancellationToken.None;

        public CancellationToken ApplicationStopped => CancellationToken.None;

        public void StopApplication() => Stopped.Set();
    }

    [Fact]
    public async Task ANotifySelfUpdateRequestRunsTheInstallDirectoryCheckAtOnce()
    {
        using var trigger = new SelfUpdateTrigger(NullLogger<SelfUpdateTrigger>.Instance);
        var lifetime = new RecordingLifetime();
        new SelfUpdateManager(NullLogger<SelfUpdateManager>.Instance, new InstalledCopy(), null!, _states, lifetime, trigger)
            .StartInstallDirectoryMonitor();

        var answer = await new NotifySelfUpdateHandler(NullLogger<NotifySelfUpdateHandler>.Instance, trigger)
            .HandleAsync(new NotifySelfUpdateRequest(new FullVersion(1, 0, 0, 0)));

        Assert.True(answer.Success);
        // No install directory in the registry here (none on Linux): the check asks the service to stop, well before
        // the monitor's own 10 s tick.
        Assert.True(lifetime.Stopped.Wait(TimeSpan.FromSeconds(5)));
    }

    public void Dispose()
    {
        try { Directory.Delete(_root, recursive: true); } catch (IOException) { }
    }
}
