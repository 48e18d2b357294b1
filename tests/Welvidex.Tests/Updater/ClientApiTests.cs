using System.Text.Json;
using Welvidex.Updater.ClientApi;
using Welvidex.Updater.Core.Models;
using FullVersion = Welvidex.Updater.Core.Models.FullVersion;
using PartialVersion = Welvidex.Updater.Core.Models.PartialVersion;
using ApiFullVersion = Welvidex.Updater.ClientApi.FullVersion;
using ApiPartialVersion = Welvidex.Updater.ClientApi.PartialVersion;
using ApiUpdateStrategy = Welvidex.Updater.ClientApi.UpdateStrategy;

namespace Welvidex.Tests.Updater;

public class ClientApiTests : IDisposable
{
    // The options of the service's RequestDispatcher.
    private static readonly JsonSerializerOptions ServiceOptions = new() { PropertyNameCaseInsensitive = true, PropertyNamingPolicy = JsonNamingPolicy.CamelCase };

    private readonly string _anchor = Path.GetTempFileName();

    public void Dispose() => File.Delete(_anchor);

    [Fact]
    public async Task RegisterSendsTheProductOverThePipe()
    {
        var server = new FramedPipeServer();
        var serving = server.ServeOnceAsync("""{"success":true,"message":"registered"}""");

        var registered = new WelvidexUpdaterApi(server).Register(
            "Prod", "", new ApiFullVersion(1, 2, 3, 4), Path.GetRelativePath(Environment.CurrentDirectory, _anchor), // sent as the full path
            isComponent: true, ApiUpdateStrategy.Latest, force: true);

        Assert.True(registered);
        var json = await serving;
        Assert.Contains("\"requestType\":\"register-product\"", json);
        var request = JsonSerializer.Deserialize<RegisterProductRequest>(json, ServiceOptions)!;
        Assert.True(request.Force);
        Assert.True(request.ClientVersion.IsCompatible());
        var product = request.ProductInfo!;
        Assert.Equal(("Prod", "Prod", _anchor, true), (product.Name, product.DisplayName, product.AnchorFilePath, product.IsComponent));
        Assert.Equal(new FullVersion(1, 2, 3, 4), product.Version);
        Assert.Equal(Welvidex.Updater.Core.Enums.UpdateStrategy.Latest, product.UpdateStrategy);
    }

    [Fact]
    public void RegisterRefusesBadArgumentsWithoutCallingTheService()
    {
        var service = new RecordingServiceCommunication();
        var api = new WelvidexUpdaterApi(service);
        var version = new ApiFullVersion(1, 2, 3, 4);

        Assert.False(api.Register("", "d", version, _anchor));
        Assert.False(api.Register("Prod", "d", version, _anchor + ".missing"));
        Assert.False(api.Register("Prod", "d", version, _anchor, updateStrategy: (ApiUpdateStrategy)42));
        Assert.False(api.Register("Prod", "d", new ApiFullVersion(1, -2, 3, 4), _anchor));
        Assert.Empty(service.Requests);
    }

    [Fact]
    public async Task UnregisterSendsNameAndVersionAndReturnsTheServiceAnswer()
    {
        var server = new FramedPipeServer();
        var serving = server.ServeOnceAsync("""{"success":false,"error":"Invalid message length"}""");

        var unregistered = new WelvidexUpdaterApi(server).Unregister("Prod", new ApiPartialVersion(1, 2, 3), force: true);

        Assert.False(unregistered);
        var request = JsonSerializer.Deserialize<UnregisterProductRequest>(await serving, ServiceOptions)!;
        Assert.Equal(("unregister-product", "Prod", true), (request.RequestType, request.ProductName, request.Force));
        Assert.Equal(new PartialVersion(1, 2, 3), request.Version);
        Assert.False(new WelvidexUpdaterApi(new RecordingServiceCommunication()).Unregister("", new ApiPartialVersion(1, 2, 3)));
    }

    [Fact]
    public void FindsTheServiceExecutableNextToOrAboveTheProduct()
    {
        var product = Path.Combine("/opt", "vendor", "product", "bin", "Product.dll");
        string Resolve(params string[] existing) =>
            new ServiceExecutablePathResolver(new FakeFileSystem(existing)).GetServiceExecutablePath(product);

        var inParent = Path.Combine("/opt", "vendor", "product", "Welvidex.Updater.Service.exe");
        var inBundle = Path.Combine("/opt", "vendor", "welvidex.updater", "Welvidex.Updater.Service.exe");
        var inTopBundle = Path.Combine("/opt", "welvidex.updater", "Welvidex.Updater.Service.exe");
        Assert.Equal(inParent, Resolve(inParent, inBundle));
        Assert.Equal(inBundle, Resolve(inBundle, inTopBundle));
        Assert.Equal(inTopBundle, Resolve(inTopBundle));
        Assert.Equal("", Resolve(Path.Combine("/opt", "vendor", "product", "bin", "Welvidex.Updater.Service.exe"), inParent)); // current folder: the service itself
        Assert.Equal("", Resolve());
    }

    /// <summary>A file system holding only the given files (and their folders).</summary>
    private sealed class FakeFileSystem(string[] files) : IFileSystem
    {
        public string GetDirectoryName(string path) => Path.GetDirectoryName(path)!;
        public string GetParentDirectory(string path) => Path.GetDirectoryName(path)!;
        public string CombinePath(string path1, string path2) => Path.Combine(path1, path2);
        public bool FileExists(string path) => files.Contains(path);
        public bool DirectoryExists(string path) => files.Any(f => f.StartsWith(path + Path.DirectorySeparatorChar));
    }
}
