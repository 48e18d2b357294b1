using DalvoVex.NamedUser;

namespace Welvidex.Tests.NamedUser;

public class NamedAccountSorcererTests
{
    private static readonly string Pid = Environment.ProcessId.ToString();
    private readonly CountingTokens tokens = new();
    private readonly NamedAccountSorcerer client = NamedAccountSorcerer.TheOneAndOnly;

    public NamedAccountSorcererTests()
    {
        client.Init("client-id", "B2C_1_signin", "B2C_1_reset", FakeNamedUserServer.Url, FakeNamedUserServer.Url,
            new[] { "advantage/read", "sessions/read" }, tokens);
        client.UMN = "u@x";
    }

    private static (int, string) Json(string body, int status = 200) => (status, body);

    [Fact]
    public void EachCallUsesItsRouteAndParsesTheReply()
    {
        var replies = new Dictionary<string, (int, string)>
        {
            ["GET /api/v1/licenses"] = Json("""{"success":true,"result":[{"activationKey":"K1","serialNumber":"S1","licenseIsActive":true}]}"""),
            ["GET /api/v1/session/timing"] = Json("""{"success":true,"result":{"sessionTimeoutInSeconds":300,"heartbeatIntervalInSeconds":60}}"""),
            ["POST /api/v1/session/login"] = Json("""{"success":true,"result":{"removeOldProcessesIsRequired":true}}"""),
            ["POST /api/v1/session/logout"] = Json("""{"success":false,"error":{"errorType":"NoSession","code":12,"message":"no session"}}""", 400),
            ["GET /api/v1/session/check"] = Json("""{"success":true,"result":true}"""),
            ["POST /api/v1/devices/login"] = Json("""{"success":true}"""),
            ["POST /api/v1/devices/logout"] = Json("""{"success":false,"error":{"errorType":"Refused","code":7,"message":"refused"}}""", 403),
            ["POST /api/v1/devices/release"] = Json("""{"success":true}"""),
            ["GET /api/v1/devices/license/activated"] = Json("""{"success":true,"result":true}"""),
            ["GET /api/v1/devices/maxnumbers"] = Json("""{"success":true,"result":5}"""),
            ["GET /api/v1/devices/flushinterval"] = Json("""{"success":true,"result":14}"""),
            ["GET /api/v1/devices/canflush"] = Json("""{"success":true,"result":true}""", 500),
            ["POST /api/v1/devices/flushall"] = Json("""{"success":true}"""),
        };
        using var server = new FakeNamedUserServer(r => replies[r.HttpMethod + " " + r.Url!.AbsolutePath]);

        var licenses = client.GetLicenses();
        Assert.Equal("K1/S1", string.Join(",", licenses.Select(l => l.activationId + "/" + l.serialNumber)));
        int timeout = 0, heartbeat = 0, max = 0, interval = 0, daysLeft = 0;
        Assert.True(client.GetSessionTiming(ref timeout, ref heartbeat));
        Assert.Equal((300, 60), (timeout, heartbeat));
        Assert.True(client.SignInSession("K1").success);
        var logout = client.SignOutSession("K1");
        Assert.Equal((false, 12, "no session"), (logout.success, logout.errorCode, logout.errorMessage));
        Assert.True(client.CheckSession("K1"));
        Assert.True(client.SignInDevice().success);
        Assert.Equal((false, 7), (client.SignOutDevice().success, client.SignOutDevice().errorCode));
        Assert.True(client.DeactivateLicenseOnServer("K1"));
        Assert.True(client.IsLicenseActivatedOnServer("K1"));
        Assert.True(client.GetMaxNumberOfDevices(ref max));
        Assert.Equal(5, max);
        Assert.True(client.GetFlushDevicesInterval(ref interval));
        Assert.Equal(14, interval);
        Assert.False(client.CanFlushDevices()); // "success":true with HTTP 500 is no success
        Assert.True(client.FlushAllDevices(ref interval, ref daysLeft).success);

        string session = $$"""{"umn":"u@x","activationKey":"K1","processId":"{{Pid}}"}""";
        Assert.Equal(new[]
        {
            "GET /api/v1/licenses", "GET /api/v1/session/timing",
            "POST /api/v1/session/login " + session, "POST /api/v1/session/logout " + session,
            "GET /api/v1/session/check?umn=u%40x&activationKey=K1",
            """POST /api/v1/devices/login {"umn":"u@x"}""", """POST /api/v1/devices/logout {"umn":"u@x"}""", """POST /api/v1/devices/logout {"umn":"u@x"}""",
            """POST /api/v1/devices/release {"umn":"u@x","activationKey":"K1"}""",
            "GET /api/v1/devices/license/activated?umn=u%40x&activationKey=K1",
            "GET /api/v1/devices/maxnumbers", "GET /api/v1/devices/flushinterval", "GET /api/v1/devices/canflush",
            "POST /api/v1/devices/flushall",
        }, server.Requests);
    }

    [Fact]
    public void A401RefreshesTheTokenAndRetriesOnce()
    {
        bool refuseAll = false;
        using var server = new FakeNamedUserServer(r => r.Headers["Authorization"] != "Bearer t1" && !refuseAll
            ? Json(r.Url!.AbsolutePath.EndsWith("licenses") ? """{"success":true,"result":[]}""" : """{"success":true,"result":2}""")
            : Json("", 401));
        int max = 0;

        Assert.NotNull(client.GetLicenses());
        tokens.Token = "t1";
        Assert.True(client.GetMaxNumberOfDevices(ref max));
        tokens.Token = "t1";
        Assert.True(client.SignInDevice().success);
        Assert.Equal(3, tokens.Refreshes);
        Assert.Equal(6, server.Requests.Count);

        // The refreshed token is refused too: no second retry.
        refuseAll = true;
        Assert.Null(client.GetLicenses());
        Assert.False(client.GetMaxNumberOfDevices(ref max));
        Assert.False(client.SignInDevice().success);
        Assert.Equal(6, tokens.Refreshes);
        Assert.Equal(12, server.Requests.Count);
    }

    [Fact]
    public void FlushRefusedWith529GivesIntervalAndDaysLeftRoundedUp()
    {
        using var server = new FakeNamedUserServer(_ => Json(
            """{"success":false,"error":{"errorType":"TooEarly","code":529,"message":"too early","data":{"flushInterval":30,"daysLeft":2.2}}}""", 409));
        int interval = 0, daysLeft = 0;

        var response = client.FlushAllDevices(ref interval, ref daysLeft);

        Assert.Equal((false, 529, 30, 3), (response.success, response.errorCode, interval, daysLeft));
    }
}
