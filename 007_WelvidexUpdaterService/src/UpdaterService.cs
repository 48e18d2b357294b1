namespace Welvidex.Updater.Service;

/// <summary>
/// Log message templates of the program's start and restart.
/// </summary>
internal static class UpdaterService
{
    public const string IsNotInstalled = "Not started from the installed copy: running as launcher";

    public const string AlreadyRunning = "{ServiceName} is already running (instance {InstanceName})";

    public const string InitFailed = "{ServiceName} failed to start";

    public const string InvalidInstallPath = "The installed executable path in the registry is missing or invalid";

    public const string RestartingApp = "Restarting into the updated files with arguments {Arguments}";

    public const string RestartInitiated = "Restart started, process {ProcessId}";

    public const string RestartFailed = "Restart into the updated files failed";
}
