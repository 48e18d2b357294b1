using System.Diagnostics;
using System.Text.Json;

namespace Welvidex.Tests.Service;

/// <summary>
/// Start, register and unregister against the running service: the CLI (through 004) and raw pipe messages.
/// </summary>
[Collection("Updater service")] // one service at a time: it holds a single-instance mutex
public class ServiceJobsTests(ServiceFixture service) : IClassFixture<ServiceFixture>
{
    private const string ClientVersion = """{"major":1,"minor":0,"patch":0,"build":1}""";

    private string Anchor(string name)
    {
        var path = Path.Combine(service.Root, name + ".exe");
        File.WriteAllText(path, name);
        return path;
    }

    private static JsonElement Parse(string json) => JsonDocument.Parse(json).RootElement;

    private string Register(string name, string version, string anchor) => service.Send(
        $$"""{"requestType":"register-product","clientVersion":{{ClientVersion}},"productInfo":{"name":"{{name}}","version":{{version}},"anchorFilePath":{{JsonSerializer.Serialize(anchor)}}},"force":false}""");

    [Fact]
    public void StartedServiceListensAndHasCreatedItsProductDatabase()
    {
        Assert.True(File.Exists(service.SocketPath));
        Assert.DoesNotContain(service.Products(), p => p.Name == "Nobody");
        var answer = Parse(service.Send($$"""{"requestType":"notify-self-update","clientVersion":{{ClientVersion}}}"""));
        Assert.True(answer.GetProperty("success").GetBoolean());
    }

    [Fact]
    public void StartedWithoutShadowFlagTheLauncherStartsTheShadowCopyThatServesThePipe()
    {
        var root = Path.Combine(service.Root, "launcher");
        var start = service.StartInfo(ServiceFixture.ServicePath);
        start.Environment["TMPDIR"] = Directory.CreateDirectory(Path.Combine(root, "tmp")).FullName;
        start.Environment["XDG_DATA_HOME"] = Directory.CreateDirectory(Path.Combine(root, "data")).FullName;
        using var launcher = Process.Start(start)!;
        try
        {
            Assert.True(launcher.WaitForExit(60_000));
            Assert.Equal(0, launcher.ExitCode);
            Assert.True(ServiceFixture.Eventually(() => File.Exists(Path.Combine(root, "tmp", "CoreFxPipe_WelvidexUpdaterPipe"))));
        }
        finally
        {
            foreach (var shadow in Process.GetProcessesByName("Welvidex.Updater.Gui.exe"))
            {
                if (shadow.MainModule?.FileName.StartsWith(root) == true)
                    shadow.Kill();
            }
        }
    }

    [Fact]
    public void RegisterAndUnregisterFromTheCli()
    {
        var anchor = Anchor("Alpha");

        Assert.Equal(0, service.RunCli("register", "--name", "Alpha", "--version", "1.2.3.4", "--anchor", anchor));
        Assert.Contains(("Alpha", "1.2.3.4"), service.Products());

        Assert.Equal(0, service.RunCli("unregister", "--name", "Alpha", "--version", "1.2.3", "--force"));
        Assert.DoesNotContain(service.Products(), p => p.Name == "Alpha");
    }

    [Fact]
    public void RegisteringTheSameProductTwiceKeepsOneRow()
    {
        var anchor = Anchor("Twice");
        var version = """{"major":2,"minor":0,"patch":0,"build":5}""";

        Assert.True(Parse(Register("Twice", version, anchor)).GetProperty("success").GetBoolean());
        var again = Parse(Register("Twice", version, anchor));

        Assert.True(again.GetProperty("success").GetBoolean());
        Assert.Single(service.Products(), p => p.Name == "Twice");
    }

    [Fact]
    public void NewerVersionReplacesTheRegistrationInPlace()
    {
        var anchor = Anchor("Upgraded");
        Register("Upgraded", """{"major":1,"minor":0,"patch":0,"build":1}""", anchor);
        File.WriteAllText(anchor, "new build");

        Assert.True(Parse(Register("Upgraded", """{"major":1,"minor":1,"patch":0,"build":2}""", anchor)).GetProperty("success").GetBoolean());

        Assert.Equal([("Upgraded", "1.1.0.2")], service.Products().Where(p => p.Name == "Upgraded"));

        // The newer version was uninstalled and the older one installed again at the same anchor path.
        File.WriteAllText(anchor, "old build again");
        Assert.True(Parse(Register("Upgraded", """{"major":1,"minor":0,"patch":0,"build":1}""", anchor)).GetProperty("success").GetBoolean());
        Assert.Equal([("Upgraded", "1.0.0.1")], service.Products().Where(p => p.Name == "Upgraded"));
    }

    [Fact]
    public void RegistrationIsRefusedWithoutValidVersionOrReadableAnchor()
    {
        var anchor = Anchor("Refused");

        var zeroVersion = Parse(Register("Refused", """{"major":0,"minor":0,"patch":0,"build":0}""", anchor));
        var missingAnchor = Parse(Register("Refused", """{"major":1,"minor":0,"patch":0,"build":1}""", anchor + ".gone"));

        Assert.False(zeroVersion.GetProperty("success").GetBoolean());
        Assert.False(missingAnchor.GetProperty("success").GetBoolean());
        Assert.DoesNotContain(service.Products(), p => p.Name == "Refused");
    }

    [Fact]
    public void UnregisterKeepsAnInstalledProductUnlessForcedOrGone()
    {
        var anchor = Anchor("Kept");
        Assert.Equal(0, service.RunCli("register", "--name", "Kept", "--version", "3.0.0.1", "--anchor", anchor));

        Assert.Equal(0, service.RunCli("unregister", "--name", "Kept", "--version", "3.0.0"));
        Assert.Contains(("Kept", "3.0.0.1"), service.Products());

        File.Delete(anchor);
        Assert.Equal(0, service.RunCli("unregister", "--name", "Kept", "--version", "3.0.0"));
        Assert.DoesNotContain(service.Products(), p => p.Name == "Kept");
    }

    [Fact]
    public void UnregisteringAnUnknownProductFails()
    {
        Assert.Equal(2, service.RunCli("unregister", "--name", "NeverRegistered", "--version", "1.0.0"));
    }

    [Fact]
    public void AStringEndingInAnEscapedBackslashIsNotTakenForBadFraming()
    {
        var anchor = Anchor("Slashed");
        var answer = Parse(service.Send($$"""{"requestType":"register-product","clientVersion":{{ClientVersion}},"productInfo":{"name":"Slashed","version":{"major":1,"minor":0,"patch":0,"build":1},"anchorFilePath":{{JsonSerializer.Serialize(anchor)}},"anchorPath":"C:\\Tools\\"},"force":false}"""));

        Assert.True(answer.GetProperty("success").GetBoolean());
    }

    [Theory]
    [InlineData("{\"a\":1}", 7, "Invalid message length")]
    [InlineData("[1,2,3,4,5,6,7,8,9]", null, "Invalid JSON structure")]
    [InlineData("{\"requestType\":\"x\"}}", null, "Invalid JSON structure")]
    [InlineData("{\"requestType\":\"a\u0001b\"}", null, "Invalid request format")]
    public void BadFramingGetsAnErrorAnswer(string message, int? declaredLength, string error)
    {
        var answer = Parse(service.Send(message, declaredLength));

        Assert.False(answer.GetProperty("success").GetBoolean());
        Assert.Equal(error, answer.GetProperty("error").GetString());
    }

    [Theory]
    [InlineData("""{"clientVersion":{"major":1,"minor":0,"patch":0,"build":1}}""")]
    [InlineData("""{"requestType":"register-product","clientVersion":{"major":0,"minor":0,"patch":0,"build":0}}""")]
    [InlineData("""{"requestType":"no-such-request","clientVersion":{"major":1,"minor":0,"patch":0,"build":1}}""")]
    [InlineData("""{"requestType":"register-product","clientVersion":{"major":1,"minor":0,"patch":0,"build":1}}""")]
    public void RequestsTheDispatcherCannotServeGetAnErrorAnswer(string request)
    {
        var answer = Parse(service.Send(request));

        Assert.False(answer.GetProperty("success").GetBoolean());
        Assert.False(string.IsNullOrEmpty(answer.GetProperty("errorMessage").GetString() ?? answer.GetProperty("message").GetString()));
    }
}
