// Stand-in for the update web API and download server the updater service (007) calls. It is not the real
// service: it answers an update check by comparing the product's version with the packages it holds in a folder,
// and serves those packages (their real size and SHA-256) with HTTP Range support.
//
// Packages: <packages>/<product>/<major.minor.patch.build>/<installer file>, e.g. packages/Demo/3.2.0.7/Demo.msi.
// Start: dotnet run --project stubs/UpdateWebApi -- --packages <folder> [--urls http://127.0.0.1:5510] [--apikey <key>]
//
// POST /api/updates/{product}?currentVersion=a.b.c.d&updateStrategy=Major|MajorMinor|MajorMinorPatch|Latest
//   200 camelCase update info (checkResult 1 = update available, 0 = none), 401/404/400 problem details.
// GET|HEAD /packages/{product}/{version}/{file}: the package, ranges honoured (206, 416).
using System.Security.Cryptography;
using System.Text.Json.Nodes;

var builder = WebApplication.CreateBuilder(args);
var packagesRoot = Path.GetFullPath(builder.Configuration["packages"] ?? "packages");
var apiKey = builder.Configuration["apikey"] ?? "local-update-api-key";
if (string.IsNullOrEmpty(builder.Configuration["urls"]))
{
    builder.WebHost.UseUrls("http://127.0.0.1:5510");
}

var app = builder.Build();

app.MapPost("/api/updates/{product}", (HttpContext context, string product, string? currentVersion, string? updateStrategy) =>
{
    if (context.Request.Headers["X-Api-Key"] != apiKey)
        return Problem(401, "Unauthorized", "The API key is missing or wrong.");
    if (!Version.TryParse(currentVersion, out var current) || current.Revision < 0)
        return Problem(400, "Bad request", $"currentVersion '{currentVersion}' is not a four-part version.");
    var strategy = updateStrategy ?? "Major";

    var productFolder = Path.Combine(packagesRoot, product);
    if (!Directory.Exists(productFolder))
        return Problem(404, "Unknown product", $"No packages are published for {product}.");

    var newest = Directory.GetDirectories(productFolder)
        .Select(dir => (Dir: dir, Ok: Version.TryParse(Path.GetFileName(dir), out var v), Version: v))
        .Where(p => p.Ok && p.Version!.Revision >= 0 && p.Version > current && IsAllowed(current, p.Version, strategy))
        .OrderByDescending(p => p.Version)
        .Select(p => (p.Dir, Version: p.Version!, File: Directory.GetFiles(p.Dir).OrderBy(f => f).FirstOrDefault()))
        .FirstOrDefault(p => p.File is not null);

    var answer = new JsonObject
    {
        ["productName"] = product,
        ["currentVersion"] = VersionJson(current),
        ["version"] = VersionJson(newest.File is null ? current : newest.Version),
        ["checkResult"] = newest.File is null ? 0 : 1,
    };
    if (newest.File is not null)
    {
        var file = new FileInfo(newest.File);
        using var stream = file.OpenRead();
        answer["packageName"] = file.Name;
        answer["fileSize"] = file.Length;
        answer["downloadURL"] = $"{context.Request.Scheme}://{context.Request.Host}/packages/{Uri.EscapeDataString(product)}/{newest.Version}/{Uri.EscapeDataString(file.Name)}";
        answer["downloadURLShaChecksum"] = Convert.ToHexString(SHA256.HashData(stream));
        answer["releaseDate"] = new DateTimeOffset(file.LastWriteTimeUtc).ToString("O");
    }

    return Results.Json(answer);
});

app.MapMethods("/packages/{product}/{version}/{file}", ["GET", "HEAD"], (string product, string version, string file) =>
{
    var path = Path.GetFullPath(Path.Combine(packagesRoot, product, version, file));
    if (!path.StartsWith(packagesRoot + Path.DirectorySeparatorChar, StringComparison.Ordinal) || !File.Exists(path))
        return Results.NotFound();
    return Results.File(path, "application/octet-stream", enableRangeProcessing: true);
});

app.Run();

static IResult Problem(int status, string title, string detail) =>
    Results.Json(new { type = "about:blank", title, status, detail }, statusCode: status,
        contentType: "application/problem+json");

// The updater's version shape on the wire (FullVersionJsonConverter): build travels as "revision".
static JsonObject VersionJson(Version v) => new()
{
    ["majorVersion"] = v.Major, ["minorVersion"] = v.Minor, ["patchVersion"] = v.Build, ["revision"] = v.Revision,
};

// An update is offered only within what the product's strategy allows.
static bool IsAllowed(Version current, Version candidate, string strategy) => strategy switch
{
    "Major" => candidate.Major == current.Major,
    "MajorMinor" => candidate.Major == current.Major && candidate.Minor == current.Minor,
    "MajorMinorPatch" => candidate.Major == current.Major && candidate.Minor == current.Minor && candidate.Build == current.Build,
    _ => true,
};
