/*
 * Actions offered when a license is close to expiring, numbered from zero.
 */
namespace resourcesGui.WelvidexLicenseWizard
{
    public enum CloseToExpirationAction
    {
        Activate = 0, Network = 1, RequestLicense = 2, LaunchSoftware = 3, None = 4
    };
}
