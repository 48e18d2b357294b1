namespace Welvidex.Updater.Service.Services;

using System.Runtime.Versioning;

/// <summary>
/// Defines the contract for managing Windows auto-start functionality
/// for the Welvidex Updater Service.
/// </summary>
internal interface IAutoStartManager
{
    /// <summary>
    /// Ensures that the service application is configured to automatically start
    /// with the Windows operating system.
    /// </summary>
    /// <remarks>
    /// This method checks for existing auto-start configurations from both
    /// registry and scheduled task methods. If auto-start isn't already configured,
    /// it attempts to configure it using the scheduled task method with automatic
    /// fallback to the registry method if the task creation fails.
    /// </remarks>
    void EnsureAutoStart();

    /// <summary>
    /// Removes all auto-start configurations for the Welvidex Updater Service
    /// from both registry and scheduled task methods.
    /// </summary>
    /// <remarks>
    /// This method cleans up auto-start entries from both possible storage locations
    /// (Windows Registry and Task Scheduler) to ensure complete removal.
    /// It's typically used during service uninstallation or when auto-start
    /// needs to be disabled entirely.
    /// </remarks>
    void RemoveAutoStart();

    /// <summary>
    /// Determines whether the currently running executable is the one installed
    /// in the system's Program Files directory.
    /// </summary>
    /// <param name="executablePath">The current executable path to verify.</param>
    /// <returns>
    /// True if the running executable is located within the Program Files or
    /// Program Files (x86) directories; otherwise, false.
    /// </returns>
    /// <remarks>
    /// This method is critical for ensuring auto-start is only configured
    /// for the permanent installed version of the service, not for development
    /// or portable versions run from other locations.
    /// </remarks>
    bool IsRunningFromInstallationPath(string executablePath);
}
