// Stand-in for the activation web service (SOAP 1.1, ControlActivation.asmx) that 001_ControlActivation's
// LiveCA proxy calls. It answers the six methods the dialog uses, from the files in its data folder:
//   licences.txt        licence numbers the service knows, each with its registration rule (FORCED or ALLOWED)
//   registration*.xml   the registration form (DataSet XML with schema), per language (registration.<lang>.xml)
//   combos.xml          the items of each dropdown list, by the field's Options name
//   users.xml           user accounts it creates (RegActivate) and checks (CheckUserName, RegisterExisting)
//   registered.txt      licence numbers registered so far, with their user
// Arguments and replies are encrypted with the cipher the dialog's licence object uses (AES, shared key).
// Start: dotnet LiveCAServer.dll --urls http://127.0.0.1:5200 [--data DIR]
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using Microsoft.AspNetCore.Http.Features;

var builder = WebApplication.CreateBuilder(args);
builder.Logging.SetMinimumLevel(LogLevel.Warning);
var app = builder.Build();
var data = Path.GetFullPath(builder.Configuration["data"] ?? Path.Combine(AppContext.BaseDirectory, "data"));
var service = new LiveCAService(data);
XNamespace soap = "http://schemas.xmlsoap.org/soap/envelope/";
XNamespace tempuri = "http://tempuri.org/";

app.MapPost("/{**path}", async (HttpContext context) =>
{
    var envelope = await XDocument.LoadAsync(context.Request.Body, LoadOptions.None, context.RequestAborted);
    var call = envelope.Root!.Element(soap + "Body")!.Elements().First();
    var method = call.Name.LocalName;
    // Through a proxy the request line holds the whole URL, so the log shows which way a call came.
    Console.WriteLine($"{method} {context.Features.Get<IHttpRequestFeature>()!.RawTarget}");
    var arguments = call.Elements().Select(e => LiveCACipher.Decrypt(e.Value)).ToArray();
    string result;
    lock (service) result = service.Call(method, arguments);
    var reply = new XDocument(new XElement(soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", soap),
        new XElement(soap + "Body", new XElement(tempuri + (method + "Response"),
            new XElement(tempuri + (method + "Result"), LiveCACipher.Encrypt(result))))));
    context.Response.ContentType = "text/xml; charset=utf-8";
    await context.Response.WriteAsync(reply.ToString(SaveOptions.DisableFormatting), context.RequestAborted);
});
app.Start();
Console.WriteLine($"LiveCA stand-in on {string.Join(" ", app.Urls)}, data in {data}");
app.WaitForShutdown();

/// <summary>The service's answers, computed from its data folder.</summary>
class LiveCAService(string data)
{
    string Data(string name) => Path.Combine(data, name);

    public string Call(string method, string[] a) => method switch
    {
        "CheckRegistration" => CheckRegistration(a[0]),
        "GetRegDefinition" => File.ReadAllText(File.Exists(Data($"registration.{a[1]}.xml")) ? Data($"registration.{a[1]}.xml") : Data("registration.xml")),
        "GetComboData" => string.Concat(XDocument.Load(Data("combos.xml")).Root!.Elements("Combo")
            .Where(c => (string?)c.Attribute("Options") == a[0]).Elements("Item")
            .Select(i => $"<rk:Item {new XAttribute("Text", (string?)i.Attribute("Text") ?? "")} {new XAttribute("Value", (string?)i.Attribute("Value") ?? "")} />")),
        "CheckUserName" => FindUser(a[0]) is null ? "NO" : "YES",
        "RegActivate" => RegActivate(a[0], a[1]),
        "RegisterExisting" => RegisterExisting(a[0], a[1], a[2]),
        _ => "ERROR",
    };

    /// <summary>Licence number → FORCED or ALLOWED, from licences.txt.</summary>
    Dictionary<string, string> Licences() => File.ReadAllLines(Data("licences.txt"))
        .Select(l => l.Split(' ', StringSplitOptions.RemoveEmptyEntries)).Where(p => p.Length == 2)
        .ToDictionary(p => p[0], p => p[1]);

    Dictionary<string, string> Registered() => File.Exists(Data("registered.txt"))
        ? File.ReadAllLines(Data("registered.txt")).Select(l => l.Split('\t')).ToDictionary(p => p[0], p => p[1])
        : [];

    void Register(string licence, string user) => File.AppendAllLines(Data("registered.txt"), [$"{licence}\t{user}"]);

    string CheckRegistration(string licence) => Registered().ContainsKey(licence) ? "REGISTERED"
        : Licences().GetValueOrDefault(licence, "UNKNOWN");

    XDocument Users() => File.Exists(Data("users.xml")) ? XDocument.Load(Data("users.xml")) : new XDocument(new XElement("Users"));

    XElement? FindUser(string name) => Users().Root!.Elements("User")
        .FirstOrDefault(u => string.Equals((string?)u.Attribute("name"), name, StringComparison.OrdinalIgnoreCase));

    static string Hash(string password, byte[] salt) =>
        Convert.ToBase64String(Rfc2898DeriveBytes.Pbkdf2(password, salt, 10000, HashAlgorithmName.SHA256, 32));

    /// <summary>
    /// A new user from the filled-in registration table (one element per row, with Fieldname and value);
    /// the installation key is the installation ID, the licence number and the computer ID run together.
    /// </summary>
    string RegActivate(string registration, string installationKey)
    {
        var rows = XDocument.Parse(registration).Root!.Elements().Where(e => e.Element("Fieldname") != null).ToList();
        string Field(string name) => (string?)rows.FirstOrDefault(r => (string?)r.Element("Fieldname") == name)?.Element("value") ?? "";
        var user = Field("Username");
        var licence = Licences().Keys.Where(installationKey.Contains).OrderByDescending(l => l.Length).FirstOrDefault();
        if (user == "" || licence is null || FindUser(user) != null) return "ERROR";
        var salt = RandomNumberGenerator.GetBytes(16);
        var users = Users();
        users.Root!.Add(new XElement("User", new XAttribute("name", user), new XAttribute("salt", Convert.ToBase64String(salt)),
            new XAttribute("hash", Hash(Field("password"), salt)), new XAttribute("installationKey", installationKey),
            rows.Where(r => (string?)r.Element("Fieldname") is not ("password" or "confirmpassword"))
                .Select(r => new XElement("Field", new XAttribute("name", (string?)r.Element("Fieldname") ?? ""), (string?)r.Element("value") ?? ""))));
        users.Save(Data("users.xml"));
        Register(licence, user);
        return "OKAY";
    }

    string RegisterExisting(string name, string password, string licence)
    {
        var user = FindUser(name);
        if (user is null || Hash(password, Convert.FromBase64String((string)user.Attribute("salt")!)) != (string?)user.Attribute("hash"))
            return "INVALID";
        if (!Licences().ContainsKey(licence)) return "ERROR";
        Register(licence, (string)user.Attribute("name")!);
        return "OKAY";
    }
}

/// <summary>
/// The cipher shared with the dialog's licence object (Encrypt/Decrypt): AES-256-CBC with the SHA-256 of the
/// shared passphrase as key, a random IV in front of the cipher text, all in Base64.
/// </summary>
static class LiveCACipher
{
    const string Passphrase = "ControlActivation LiveCA";
    static readonly byte[] Key = SHA256.HashData(Encoding.UTF8.GetBytes(Passphrase));

    public static string Encrypt(string text)
    {
        using var aes = Aes.Create();
        aes.Key = Key;
        return Convert.ToBase64String([.. aes.IV, .. aes.EncryptCbc(Encoding.UTF8.GetBytes(text), aes.IV)]);
    }

    public static string Decrypt(string text)
    {
        var bytes = Convert.FromBase64String(text);
        using var aes = Aes.Create();
        aes.Key = Key;
        return Encoding.UTF8.GetString(aes.DecryptCbc(bytes.AsSpan(16), bytes.AsSpan(0, 16)));
    }
}
