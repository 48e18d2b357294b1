/*
 * Choices offered when the license server connection fails, with explicit numeric values.
 */
namespace resourcesGui.WelvidexLicenseWizard
{
    public enum BadConnectionOptions
    {
        RetryConnection = 0, GenerateOfflineRequest = 1, None = 2, CustomOptions = 3
    };
}
