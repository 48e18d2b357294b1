using System.Security.Cryptography;

namespace Welvidex.Tests.Service;

/// <summary>The service with the update web API stand-in on 127.0.0.1:5520.</summary>
public sealed class UpdateServiceFixture() : ServiceFixture(5520);

/// <summary>
/// The update check and the download against the running service and the update web API stand-in.
/// </summary>
[Collection("Updater service")]
public class UpdateJobsTests(UpdateServiceFixture service) : IClassFixture<UpdateServiceFixture>
{
    private const long Verified = 3;

    private string Publish(string product, string version, int size)
    {
        var folder = Directory.CreateDirectory(Path.Combine(service.PackagesDir, product, version)).FullName;
        var package = Path.Combine(folder, product + ".msi");
        File.WriteAllBytes(package, RandomNumberGenerator.GetBytes(size));
        return package;
    }

    private void Register(string product, string version, string strategy)
    {
        var anchor = Path.Combine(service.Root, product + ".exe");
        File.WriteAllText(anchor, product);
        Assert.Equal(0, service.RunCli("register", "--name", product, "--version", version, "--anchor", anchor, "--strategy", strategy));
    }

    private object[]? DownloadState(string product) =>
        service.Query($"SELECT State, FilePath, TargetVersion FROM DownloadStates WHERE ProductName = '{product}'").SingleOrDefault();

    private bool Checked(string product) =>
        service.Query($"SELECT LastChecked FROM Products WHERE Name = '{product}'").Single()[0] is not DBNull;

    [Fact]
    public void NewerPackageIsFoundDownloadedAndVerified()
    {
        var package = Publish("Fresh", "2.0.0.5", 300_000);

        Register("Fresh", "2.0.0.1", "Major");

        Assert.True(ServiceFixture.Eventually(() => DownloadState("Fresh") is [Verified, ..]));
        var state = DownloadState("Fresh")!;
        Assert.Equal("2.0.0.5", state[2]);
        Assert.Equal(SHA256.HashData(File.ReadAllBytes(package)), SHA256.HashData(File.ReadAllBytes((string)state[1])));
    }

    [Fact]
    public void TheStrategyKeepsAnotherMajorVersionAway()
    {
        Publish("NextMajor", "2.0.0.1", 1000);

        Register("NextMajor", "1.0.0.1", "Major");

        Assert.True(ServiceFixture.Eventually(() => Checked("NextMajor")));
        Assert.Null(DownloadState("NextMajor"));
    }

    [Fact]
    public void AtStartOnlyProductsNotCheckedForADayAreChecked()
    {
        Publish("Recent", "4.0.0.9", 1000);
        Publish("Stale", "4.0.0.9", 1000);
        Register("Recent", "4.0.0.1", "Major");
        Register("Stale", "4.0.0.1", "Major");
        Assert.True(ServiceFixture.Eventually(() => DownloadState("Recent") is [Verified, ..] && DownloadState("Stale") is [Verified, ..]));
        // The rows go, the downloaded files stay: a complete file is verified again without a download (no 416).
        service.Query("DELETE FROM DownloadStates WHERE ProductName IN ('Recent', 'Stale')");
        service.Query("UPDATE Products SET LastChecked = '2020-01-01 00:00:00+00:00' WHERE Name = 'Stale'");

        service.Restart();

        Assert.True(ServiceFixture.Eventually(() => DownloadState("Stale") is [Verified, ..]));
        Assert.Null(DownloadState("Recent"));
    }
}
