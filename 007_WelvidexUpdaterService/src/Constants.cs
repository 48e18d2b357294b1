namespace Welvidex.Updater.Service;

/// <summary>
/// Fixed texts and registry names of the service.
/// </summary>
internal static class Constants
{
    public const string unableToFetchUpdatesForProduct = "Unable to fetch updates for the product";

    public const string noDetailsAvailable = "No details available";

    /// <summary>Uninstall key the installer writes for the updater.</summary>
    public const string InnoSetupRegistryPath = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall\Welvidex Updater_is1";

    /// <summary>Value of <see cref="InnoSetupRegistryPath"/> holding the installed application's folder.</summary>
    public const string AppPathValueName = "Inno Setup: App Path";
}

/// <summary>
/// Per-user registry key where the service keeps the manual update policy it last applied.
/// </summary>
internal static class RegistryPaths
{
    public const string AccioManagement = @"Software\Welvidex\Updater\Management";
}

/// <summary>
/// Names under <see cref="RegistryPaths.AccioManagement"/>.
/// </summary>
internal static class RegistryValues
{
    public const string GlobalEntryName = "Global";

    public const string PolicyModeName = "PolicyMode";
}
