using Welvidex.Updater.Cli;
using Welvidex.Updater.ClientApi;
using Welvidex.Updater.Core.Models;
using FullVersion = Welvidex.Updater.Core.Models.FullVersion;
using PartialVersion = Welvidex.Updater.Core.Models.PartialVersion;

namespace Welvidex.Tests.Updater;

public class CliTests : IDisposable
{
    private readonly string _anchor = Path.GetTempFileName();
    private readonly RecordingServiceCommunication _service = new();

    public void Dispose() => File.Delete(_anchor);

    private ExitCode Run(params string[] args) => Program.Run(args, new WelvidexUpdaterApi(_service));

    [Fact]
    public void RegisterDrivesTheApi()
    {
        Assert.Equal(ExitCode.Success, Run("register", "--name", "Prod", "--version", "2.0.1.7", "--anchor", _anchor, "--strategy", "majorminor", "--component"));

        var request = Assert.IsType<RegisterProductRequest>(Assert.Single(_service.Requests));
        var product = request.ProductInfo!;
        Assert.Equal(("Prod", "Prod", _anchor, true, false), (product.Name, product.DisplayName, product.AnchorFilePath, product.IsComponent, request.Force));
        Assert.Equal(new FullVersion(2, 0, 1, 7), product.Version);
        Assert.Equal(Welvidex.Updater.Core.Enums.UpdateStrategy.MajorMinor, product.UpdateStrategy);
    }

    [Fact]
    public void UnregisterDrivesTheApi()
    {
        Assert.Equal(ExitCode.Success, Run("unregister", "--name", "Prod", "--version", "2.0.1", "--force"));

        var request = Assert.IsType<UnregisterProductRequest>(Assert.Single(_service.Requests));
        Assert.Equal(("Prod", true), (request.ProductName, request.Force));
        Assert.Equal(new PartialVersion(2, 0, 1), request.Version);
    }

    [Fact]
    public void ExitCodes()
    {
        Assert.Equal(ExitCode.Success, Run("help"));
        Assert.Equal(ExitCode.InvalidArguments, Run());
        Assert.Equal(ExitCode.UnknownCommand, Run("upgrade"));
        Assert.Equal(ExitCode.InvalidArguments, Run("register", "--name", "Prod", "--anchor", _anchor));                       // required option missing
        Assert.Equal(ExitCode.InvalidArguments, Run("register", "--name", "Prod", "--version", "2.0.1", "--anchor", _anchor));  // three parts
        Assert.Equal(ExitCode.InvalidArguments, Run("unregister", "--name", "Prod", "--version", "2.-1.0"));
        Assert.Equal(ExitCode.InvalidArguments, Run("register", "--name", "Prod", "--version", "2.0.1.7", "--anchor", _anchor, "--strategy", "7"));
        Assert.Equal(ExitCode.InvalidArguments, Run("unregister", "--name", "Prod", "--version", "2.0.1", "--color", "red"));
        Assert.Equal(ExitCode.InvalidArguments, Run("unregister", "--name", "--version", "2.0.1"));                            // option without value
        Assert.Equal(ExitCode.InvalidArguments, Run("unregister", "--name", "A", "--name", "B", "--version", "2.0.1"));
        Assert.Empty(_service.Requests);

        _service.Answer = false;
        Assert.Equal(ExitCode.OperationFailed, Run("unregister", "--name", "Prod", "--version", "2.0.1"));
        Assert.Equal(ExitCode.OperationFailed, Run("register", "--name", "Prod", "--version", "2.0.1.7", "--anchor", _anchor + ".missing"));
    }
}
