/*
 * Lists the two ways a license can be activated: online or offline.
 */
namespace resourcesGui.WelvidexLicenseWizard
{
    public enum ActivationType
    {
        Online = 0, Offline = 1
    };
}
