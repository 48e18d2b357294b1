// Stand-in for a host product's floating-server lists: their licence servers refuse every registration.
using System.Linq;
using resourcesGui;
using resourcesGui.Network;

namespace LicenseWizardExample
{
    /// <summary>
    /// The host's Flex and Cryptlex floating-server lists, standing in for licence servers that
    /// refuse every registration: the lists stay empty and each server the user enters is answered
    /// with an error naming it.
    /// </summary>
    public class RefusingServerRepositories : FloatingServerRepositoryProvider
    {
        public IFloatingServerRepository GetNetworkFlexeraServersManager() { return flex; }
        public IFloatingServerRepository GetNetworkCryptlexServersManager() { return cryptlex; }

        private readonly IFloatingServerRepository flex = Create(LicenseSystem.Flex);
        private readonly IFloatingServerRepository cryptlex = Create(LicenseSystem.Cryptlex);

        private static IFloatingServerRepository Create(LicenseSystem licenseSystem)
        {
            return new FloatingServerRepositoryHelper(
                licenseSystem,
                () => Enumerable.Empty<IFloatingServerData>(),
                (string serverName, string port, bool overwrite, bool testCheckout, out string error) =>
                {
                    error = "The " + licenseSystem + " licence server " + (port.Length > 0 ? port + "@" : string.Empty) + serverName + " refused the registration.";
                    return false;
                },
                // Nothing is ever registered, so there is nothing to remove and no seat in use.
                (serverName, port) => true,
                (serverName, port) => false);
        }
    }
}
