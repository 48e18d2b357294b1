// Stand-in for the Flex licence manager of Welvidex.Protection.Managed (see LicenseUtilityManagerCs.cs).
using System.Collections.Generic;
using resourcesGui;
using resourcesGui.Network;

namespace Welvidex.Protection.Managed
{
    public class FlexLicenseUtilityManagerCs : LicenseUtilityManagerCs, IFloatingServerRepository
    {
        private readonly FloatingServerStore floatingServers = new FloatingServerStore("Flex");

        protected override string SystemName => "Flex";

        protected override string KeyPattern => "[A-Z0-9]{4}(-[A-Z0-9]{4}){7}";

        public bool DeactivateOnline(string key, ref string err)
        {
            err = NoActiveLicense("the activation key " + key);
            return false;
        }

        public bool DeactivateOffline(string path, ref string err)
        {
            err = Refusal("offline deactivation response " + System.IO.Path.GetFileName(path));
            return false;
        }

        /// <summary>Writes the request; unactivated names the key that is still to be activated.</summary>
        public bool GenerateRequestFileForOfflineActivation(string key, string serial, string path, ref string unactivated)
        {
            unactivated = key;
            return WriteActivationRequest(key, serial, path);
        }

        public bool GenerateRequestFileForOfflineDeactivation(string key, string serial, string path, ref string err)
        {
            err = NoActiveLicense("the activation key " + key);
            return false;
        }

        public LicenseSystem Type => LicenseSystem.Flex;

        public IEnumerable<IFloatingServerData> GetFloatingServers() => floatingServers.GetFloatingServers();

        public bool RegisterFloatingServer(string serverName, string port, bool overwrite, bool testCheckout, out string error) => floatingServers.Register(serverName, port, overwrite, testCheckout, out error);

        public bool UnregisterFloatingServer(string serverName, string port) => floatingServers.Unregister(serverName, port);

        public bool IsServerInUse(string serverName, string port) => false;
    }
}
