// Example caller of the DalvoVex.NamedUser library, the part a product holds: Init with a token handler, then
// each call, printing its outcome. Run it against the named-user server stand-in (stubs/NamedUserServer):
//   dotnet run --project examples/NamedUser -- http://127.0.0.1:5400 user@example.com
// B2C sign-in needs a tenant and a browser, so the token handler below signs in at the stand-in's /signin.
// It starts with a token the server does not know: the first call gets 401, the client refreshes and retries once.
using DalvoVex.NamedUser;

string server = args.Length > 0 ? args[0] : "http://127.0.0.1:5400";
string umn = args.Length > 1 ? args[1] : "user@example.com";
const string activationKey = "NU-0001-EXAMPLE";

NamedAccountSorcerer client = NamedAccountSorcerer.TheOneAndOnly;
client.Init("2b5f8a3e-7d4c-4e1a-9b0f-6c2d1e8a7f30", "B2C_1_signupsignin", "B2C_1_passwordreset", server, server,
    new[] { "https://welvidex.onmicrosoft.com/advantage/user_impersonation", "https://welvidex.onmicrosoft.com/sessions/user_impersonation" },
    new StandInSignIn(server, umn));
client.UMN = umn;

var silent = client.SilentlyAuthenticate();
Console.WriteLine($"SilentlyAuthenticate: umn '{silent.UMN}', {silent.LastError}");

List<LicenseData> licenses = client.GetLicenses();
Console.WriteLine("GetLicenses: " + (licenses == null ? "refused (no named-user licence)" : string.Join(", ", licenses.Select(l => l.activationId + "/" + l.serialNumber))));
int timeout = 0, heartbeat = 0;
Console.WriteLine($"GetSessionTiming: {client.GetSessionTiming(ref timeout, ref heartbeat)}, timeout {timeout} s, heartbeat {heartbeat} s");
Print("SignInSession", client.SignInSession(activationKey));
Console.WriteLine("CheckSession: " + client.CheckSession(activationKey));
Print("SignOutSession", client.SignOutSession(activationKey));
Print("SignInDevice", client.SignInDevice());
Print("SignOutDevice", client.SignOutDevice());
Console.WriteLine("IsLicenseActivatedOnServer: " + client.IsLicenseActivatedOnServer(activationKey));
Console.WriteLine("DeactivateLicenseOnServer: " + client.DeactivateLicenseOnServer(activationKey));
int maxDevices = 0, flushInterval = 0, daysLeft = 0;
Console.WriteLine($"GetMaxNumberOfDevices: {client.GetMaxNumberOfDevices(ref maxDevices)}, {maxDevices} devices");
Console.WriteLine($"GetFlushDevicesInterval: {client.GetFlushDevicesInterval(ref flushInterval)}, every {flushInterval} days");
Console.WriteLine("CanFlushDevices: " + client.CanFlushDevices());
Print("FlushAllDevices", client.FlushAllDevices(ref flushInterval, ref daysLeft));
Console.WriteLine("CanFlushDevices: " + client.CanFlushDevices());
Print("FlushAllDevices again", client.FlushAllDevices(ref flushInterval, ref daysLeft));
Console.WriteLine($"  flush interval {flushInterval} days, next flush in {daysLeft} days");
Console.WriteLine("StartWatcher: " + NamedAccountSorcerer.StartWatcher());
client.RegisterProcessId();
Console.WriteLine("ClearAuthentication: " + client.ClearAuthentication());

static void Print(string call, Response response) =>
    Console.WriteLine($"{call}: success {response.success}, error {response.errorCode} {response.errorMessage}");

/// <summary>Plain sign-in stand-in: gets a bearer token for the user from the stand-in server.</summary>
class StandInSignIn : ITokenHandler
{
    private readonly HttpClient http;
    private readonly string umn;
    private string token = "token-from-an-earlier-run";

    public StandInSignIn(string server, string umn)
    {
        http = new HttpClient { BaseAddress = new Uri(server) };
        this.umn = umn;
    }

    public string GetToken() => token;

    public bool RefreshToken()
    {
        HttpResponseMessage response = http.PostAsync("/signin?umn=" + Uri.EscapeDataString(umn), null).Result;
        if (!response.IsSuccessStatusCode)
            return false;
        token = response.Content.ReadAsStringAsync().Result;
        Console.WriteLine("  (401: token refreshed at the sign-in stand-in, call retried)");
        return true;
    }
}
