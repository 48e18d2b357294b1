namespace Welvidex.Updater.Service.Services.Installation;
using Core.Models;

/// <summary>
/// Values match standard Windows Installer exit codes; 3010 still counts as success but needs a
/// reboot.
/// </summary>
enum MsiExitCode
{
    Success = 0,
    SuccessRebootRequired = 3010,
    UserCancelled = 1602,
    FatalError = 1603,
    PackageCouldNotBeOpened = 1619,
    PackageInvalid = 1620,
    AnotherInstallInProgress = 1618,
    PlatformNotSupported = 1633
}

/// <summary>
/// Ordered from no UI to full UI.
/// </summary>
enum MsiInstallationStrategy
{
    Silent,
    Passive,
    ReducedUI,
    BasicUI,
    Interactive
}

interface IUpdateInstaller
{
    /// <summary>
    /// Initiates the installation process of an update asynchronously.
    /// </summary>
    /// <param name="cancellationToken">Token to cancel the installation process.</param>
    Task<UpdateResult> InstallAsync(CancellationToken cancellationToken = default);
}
