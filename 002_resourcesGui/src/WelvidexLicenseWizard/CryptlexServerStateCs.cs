/*
 * Reachability states of a Cryptlex license server, with Unknown as zero.
 */
namespace resourcesGui.WelvidexLicenseWizard
{
    public enum CryptlexServerStateCs
    {
        Unknown = 0,
        Healthy = 1,
        Unreachable = 2
    }
}
