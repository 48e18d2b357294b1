// Stand-in for the Welvidex telemetry gateway that 009 RallaFen (GrTelemetryEventsManager) talks to, and for the
// Google Analytics 4 collect endpoint its settings point at. Listens on 127.0.0.1 only.
//   GET  /api/event-routing      the routing file it holds (routing.json beside the program)
//   POST /api/{world|internal}   an event batch, appended as one line to <store>/events.jsonl
//   POST /mp/collect             a GA4 batch, appended to <store>/ga4.jsonl
//   POST /api/consumptions       records the amounts in <store>/consumptions.jsonl and answers, per key, the
//                                maximum from limits.json and the current total recorded for that serial number
//   POST /control/refuse?status=503   answer event batches with that status from now on (status=0: accept again)
// Start: dotnet run --project stubs/TelemetryGateway -- [--urls http://127.0.0.1:5300] [--store DIR]
using System.Text.Json;
using System.Text.Json.Nodes;

var builder = WebApplication.CreateBuilder(args);
builder.WebHost.UseUrls(builder.Configuration["urls"] ?? "http://127.0.0.1:5300");
var app = builder.Build();
string store = Path.GetFullPath(app.Configuration["store"] ?? "gateway-store");
Directory.CreateDirectory(store);
string routingFile = Path.Combine(AppContext.BaseDirectory, "routing.json");
string limitsFile = Path.Combine(AppContext.BaseDirectory, "limits.json");
int refuseStatus = 0;
var fileLock = new object();

void Append(string file, string line)
{
    lock (fileLock) File.AppendAllText(Path.Combine(store, file), line.ReplaceLineEndings(" ") + "\n");
}

app.MapGet("/api/event-routing", () => Results.Text(File.ReadAllText(routingFile), "application/json"));

app.MapPost("/control/refuse", (int status) =>
{
    refuseStatus = status;
    return Results.Text("refusing with " + status + "\n");
});

app.MapPost("/mp/collect", async (HttpRequest request) =>
{
    Append("ga4.jsonl", await new StreamReader(request.Body).ReadToEndAsync());
    return Results.NoContent();
});

app.MapPost("/api/consumptions", async (HttpRequest request) =>
{
    var body = JsonNode.Parse(await new StreamReader(request.Body).ReadToEndAsync())?.AsObject();
    string? serial = (string?)body?["serial_number"];
    if (body?["consumption"] is not JsonObject consumption || string.IsNullOrEmpty(serial))
        return Results.BadRequest();
    var limits = JsonNode.Parse(File.ReadAllText(limitsFile))!.AsObject();
    var reply = new JsonObject();
    lock (fileLock)
    {
        string recordFile = Path.Combine(store, "consumptions.jsonl");
        foreach (var (key, amount) in consumption)
            File.AppendAllText(recordFile, new JsonObject { ["serial_number"] = serial, ["key"] = key, ["amount"] = (double)amount! }.ToJsonString() + "\n");
        var recorded = File.ReadAllLines(recordFile).Select(line => JsonNode.Parse(line)!).ToList();
        foreach (var (key, _) in consumption)
            reply[key] = new JsonObject
            {
                ["maximum"] = limits[key] is JsonNode max ? (double)max : 0,
                ["current"] = recorded.Where(r => (string?)r["serial_number"] == serial && (string?)r["key"] == key).Sum(r => (double)r["amount"]!)
            };
    }
    return Results.Json(new JsonObject { ["consumption"] = reply });
});

app.MapPost("/api/{licenseType}", async (string licenseType, HttpRequest request) =>
{
    if (refuseStatus != 0)
        return Results.StatusCode(refuseStatus);
    string body = await new StreamReader(request.Body).ReadToEndAsync();
    JsonDocument.Parse(body).Dispose();
    Append("events.jsonl", body);
    return Results.Accepted();
});

app.Run();
