/*
 * Records from the startup arguments whether to show the manager at launch.
 */
namespace Welvidex.Updater.Service.Infrastructure;

internal sealed class StartupOptions
{
    public bool ShowManagerOnStartup { get; }

    public StartupOptions(string[] args)
    {
        ShowManagerOnStartup = ShadowCopyLauncher.IsShowManagerRequested(args);
    }
}
