using System.Diagnostics;
using System.Security.Cryptography;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging.Abstractions;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;
using Welvidex.Updater.Service.Extensions;
using Welvidex.Updater.Service.Infrastructure;
using Welvidex.Updater.Service.Services;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Registration;
using Welvidex.Updater.Service.Utilities;
using Welvidex.Updater.Translations;

namespace Welvidex.Tests.Service;

/// <summary>
/// The update web API stand-in alone (127.0.0.1:5530), serving one package, and a private product database for the
/// download manager run in this process.
/// </summary>
public sealed class DownloadServerFixture : IDisposable
{
    private readonly Process _server;
    private readonly string? _dataHome = Environment.GetEnvironmentVariable("XDG_DATA_HOME");

    public string Root { get; } = Directory.CreateTempSubdirectory("svc-downloads").FullName;

    public byte[] Package { get; } = RandomNumberGenerator.GetBytes(250_000);

    public string PackageUrl => "http://127.0.0.1:5530/packages/Pkg/1.0.0.2/Pkg.msi";

    public DownloadServerFixture()
    {
        var folder = Directory.CreateDirectory(Path.Combine(Root, "packages", "Pkg", "1.0.0.2")).FullName;
        File.WriteAllBytes(Path.Combine(folder, "Pkg.msi"), Package);
        var info = new ProcessStartInfo("dotnet") { RedirectStandardOutput = true, RedirectStandardError = true };
        foreach (var argument in new[] { ServiceFixture.UpdateServerPath, "--packages", Path.Combine(Root, "packages"), "--urls", "http://127.0.0.1:5530" })
            info.ArgumentList.Add(argument);
        _server = Process.Start(info)!;
        if (!ServiceFixture.Eventually(() => Reachable()))
            throw new InvalidOperationException("The update web API stand-in did not start.");

        // The service's database lives under the local application data folder of this process.
        var data = Directory.CreateDirectory(Path.Combine(Root, "data")).FullName;
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", data);
        using var context = new ProductStorageDbContextFactory().CreateDbContext([]);
        context.Database.EnsureCreated();
    }

    private bool Reachable()
    {
        try
        {
            using var client = new HttpClient();
            return client.Send(new HttpRequestMessage(HttpMethod.Head, PackageUrl)).IsSuccessStatusCode;
        }
        catch (HttpRequestException)
        {
            return false;
        }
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

/// <summary>The download's rules: resume, 416 and the checksum check.</summary>
public class DownloadTests(DownloadServerFixture server) : IClassFixture<DownloadServerFixture>
{
    private sealed class DefaultTextTranslator : ITranslator
    {
        public void StaticTranslateString(string defaultTranslation, ref string translatedString) => translatedString = defaultTranslation;

        public void StaticTranslateStringFromMdb(string defaultTranslation, string automationString, long translatorId, ref string translatedString) =>
            translatedString = defaultTranslation;
    }

    private sealed class PlainHttpClientFactory : IHttpClientFactory
    {
        public HttpClient CreateClient(string name) => new();
    }

    /// <summary>Answers 503 once, to the first request that <paramref name="busy"/> picks.</summary>
    private sealed class BusyOnce(Func<HttpRequestMessage, bool> busy) : DelegatingHandler(new HttpClientHandler())
    {
        private bool _answered;

        protected override Task<HttpResponseMessage> SendAsync(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            if (_answered || !busy(request))
                return base.SendAsync(request, cancellationToken);
            _answered = true;
            return Task.FromResult(new HttpResponseMessage(System.Net.HttpStatusCode.ServiceUnavailable));
        }
    }

    [Theory]
    [InlineData("none")]
    [InlineData("first")]
    [InlineData("ranged")]
    public async Task AnInterruptedDownloadResumesFromWhatIsOnDisk(string busyRequest)
    {
        using var file = new MemoryStream();
        file.Write(server.Package, 0, 100_000);
        var reported = new List<long>();
        var client = new HttpClient(new BusyOnce(r => busyRequest == "first" || busyRequest == "ranged" && r.Headers.Range != null));

        await new FileDownloader(client, retryBaseDelay: TimeSpan.FromMilliseconds(10)).DownloadWithResumeAsync(server.PackageUrl, file,
            server.Package.Length, () => null, TimeSpan.FromSeconds(10), new SynchronousProgress(p => reported.Add(p.bytes)));

        Assert.Equal(server.Package, file.ToArray());
        Assert.True(reported[0] > 100_000);
    }

    [Fact]
    public async Task AThrottledDownloadKeepsToItsRate()
    {
        using var file = new MemoryStream();
        using var timeout = new CancellationTokenSource(TimeSpan.FromSeconds(20));
        var clock = Stopwatch.StartNew();

        await new FileDownloader(new HttpClient()).DownloadWithResumeAsync(server.PackageUrl, file, server.Package.Length,
            () => 100_000, TimeSpan.FromSeconds(10), cancellationToken: timeout.Token);

        Assert.Equal(server.Package, file.ToArray());
        Assert.InRange(clock.Elapsed.TotalSeconds, 1.5, 20);
    }

    [Fact]
    public async Task ACompleteFileGets416()
    {
        using var file = new MemoryStream(server.Package.ToArray());

        await Assert.ThrowsAsync<InvalidOperationException>(() => new FileDownloader(new HttpClient()).DownloadWithResumeAsync(
            server.PackageUrl, file, server.Package.Length, () => null, TimeSpan.FromSeconds(10)));
    }

    [Fact]
    public async Task APackageWithTheWrongChecksumIsRejected()
    {
        var factory = new ProductStorageDbContextFactory();
        var states = new DownloadStateManager(NullLogger<DownloadStateManager>.Instance, factory);
        var manager = new UpdateDownloadManager(NullLogger<UpdateDownloadManager>.Instance, states, new PlainHttpClientFactory(),
            new DownloadProgressTracker(), new UserSettingsProvider(NullLogger<UserSettingsProvider>.Instance, factory),
            new DefaultTextTranslator(), new InstallerSignatureVerifier(NullLogger<InstallerSignatureVerifier>.Instance),
            downloadsPath: Path.Combine(server.Root, "downloads"));
        var current = new FullVersion(1, 0, 0, 1);
        var update = new UpdateInfo
        {
            ProductName = "WrongSum", Version = new FullVersion(1, 0, 0, 2), FileSize = server.Package.Length, PackageName = "Pkg.msi",
            DownloadURL = server.PackageUrl, DownloadURLShaChecksum = new string('0', 64),
        };

        var result = await manager.DownloadUpdateAsync(update, current, UpdateStrategy.Major);

        Assert.False(result.Success);
        Assert.Equal(DownloadState.Failed, (await states.GetDownloadStateAsync("WrongSum", current))!.State);
        Assert.Empty(Directory.GetFiles(Path.Combine(server.Root, "downloads")));
    }

    [Fact]
    public async Task AForcedCheckPassesTheDailyGateOnceInItsCooldown()
    {
        var builder = Host.CreateApplicationBuilder();
        builder.Configuration["WebApiClient:BaseUrl"] = "http://127.0.0.1:5530/api/updates/";
        builder.Services.AddSingleton(new StartupOptions([]));
        builder.Services.AddUpdaterDatabases();
        builder.Services.AddUpdaterServices(builder.Configuration);
        using var host = builder.Build();
        var anchor = Path.Combine(server.Root, "Pkg.exe");
        File.WriteAllText(anchor, "installed");
        await host.Services.GetRequiredService<ProductRegistryManager>().RegisterProductAsync(new ProductRegistration
        {
            Name = "Pkg", Version = new FullVersion(1, 0, 0, 0), AnchorFilePath = anchor, LastChecked = DateTimeOffset.Now,
        });
        var updater = host.Services.GetRequiredService<UpdaterBackgroundService>();

        Assert.True(await updater.ForceUpdateCheckAsync());
        Assert.False(await updater.ForceUpdateCheckAsync());

        var state = await host.Services.GetRequiredService<DownloadStateManager>().GetDownloadStateAsync("Pkg", new FullVersion(1, 0, 0, 0));
        Assert.Equal(DownloadState.Verified, state!.State);
        Assert.Equal(server.Package, File.ReadAllBytes(state.FilePath));
    }

    private sealed class SynchronousProgress(Action<(long bytes, long totalBytes, double speed)> report)
        : IProgress<(long bytes, long totalBytes, double speed)>
    {
        public void Report((long bytes, long totalBytes, double speed) value) => report(value);
    }
}
