// Stand-in for the named-user licence server and its B2C sign-in, which the DalvoVex.NamedUser client
// (011_DalvoVexNamedUser) calls and which can't be had here. It serves the client's /api/v1 routes on
// 127.0.0.1 and grants no licence: licence, session and device requests are refused with the response
// shapes the client parses. Session timing, device cap and flush interval come from its own settings
// (command line or environment, names below); the device flush is ruled by the last flush it recorded.
// Sign-in is a plain stand-in: POST /signin?umn=NAME hands out a random bearer token, valid for
// TokenLifetimeSeconds; any other token gets 401.
using System.Collections.Concurrent;

var builder = WebApplication.CreateBuilder(args);
if (string.IsNullOrEmpty(builder.Configuration["urls"]))
    builder.WebHost.UseUrls("http://127.0.0.1:5400");
var app = builder.Build();

int sessionTimeout = app.Configuration.GetValue("SessionTimeoutInSeconds", 300);
int heartbeat = app.Configuration.GetValue("HeartbeatIntervalInSeconds", 60);
int maxDevices = app.Configuration.GetValue("MaxNumberOfDevices", 3);
int flushInterval = app.Configuration.GetValue("FlushIntervalInDays", 30);
var tokenLifetime = TimeSpan.FromSeconds(app.Configuration.GetValue("TokenLifetimeSeconds", 3600));
var tokens = new ConcurrentDictionary<string, (string Umn, DateTime Expires)>();
var lastFlush = new ConcurrentDictionary<string, DateTime>();

IResult Ok(object result) => Results.Json(new { success = true, result });
IResult Refused(int status, string errorType, int code, string message, object? data = null) =>
    Results.Json(new { success = false, error = new { errorType, code, message, data } }, statusCode: status);
double DaysLeft(string umn) =>
    lastFlush.TryGetValue(umn, out var at) ? Math.Max(0, flushInterval - (DateTime.UtcNow - at).TotalDays) : 0;

app.MapPost("/signin", (string umn) =>
{
    string token = Guid.NewGuid().ToString("N");
    tokens[token] = (umn, DateTime.UtcNow + tokenLifetime);
    return Results.Text(token);
});

var api = app.MapGroup("/api/v1").AddEndpointFilter(async (context, next) =>
{
    string auth = context.HttpContext.Request.Headers.Authorization.ToString();
    if (!auth.StartsWith("Bearer ") || !tokens.TryGetValue(auth[7..], out var signedIn) || signedIn.Expires < DateTime.UtcNow)
        return Results.Unauthorized();
    context.HttpContext.Items["umn"] = signedIn.Umn;
    return await next(context);
});

api.MapGet("/licenses", () => Refused(403, "LicenseRefused", 403, "No named-user licence is assigned to this user."));
api.MapGet("/session/timing", () => Ok(new { sessionTimeoutInSeconds = sessionTimeout, heartbeatIntervalInSeconds = heartbeat }));
api.MapPost("/session/login", () => Refused(403, "LicenseRefused", 403, "No named-user licence: no session can be opened."));
api.MapPost("/session/logout", () => Refused(409, "NoSession", 409, "No session is open for this licence and process."));
api.MapGet("/session/check", () => Ok(false));
api.MapPost("/devices/login", () => Refused(403, "LicenseRefused", 403, "No named-user licence: this device cannot be signed in."));
api.MapPost("/devices/logout", () => Refused(409, "NoDevice", 409, "This device is not signed in."));
api.MapPost("/devices/release", () => Refused(409, "NoDevice", 409, "No licence is activated on a device of this user."));
api.MapGet("/devices/license/activated", () => Ok(false));
api.MapGet("/devices/maxnumbers", () => Ok(maxDevices));
api.MapGet("/devices/flushinterval", () => Ok(flushInterval));
api.MapGet("/devices/canflush", (HttpContext context) => Ok(DaysLeft((string)context.Items["umn"]!) == 0));
api.MapPost("/devices/flushall", (HttpContext context) =>
{
    string umn = (string)context.Items["umn"]!;
    double daysLeft = DaysLeft(umn);
    if (daysLeft > 0)
        return Refused(409, "FlushTooEarly", 529, "The devices were flushed less than the flush interval ago.", new { flushInterval, daysLeft });
    lastFlush[umn] = DateTime.UtcNow;
    return Results.Json(new { success = true });
});

app.Run();
