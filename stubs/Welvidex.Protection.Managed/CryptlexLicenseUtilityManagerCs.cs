// Stand-in for the Cryptlex licence manager of Welvidex.Protection.Managed (see LicenseUtilityManagerCs.cs):
// named-user sign-in, licence activation and deactivation are refused; nobody is signed in.
using System.Collections.Generic;
using System.IO;
using resourcesGui;
using resourcesGui.Network;

namespace Welvidex.Protection.Managed
{
    public class CryptlexLicenseUtilityManagerCs : LicenseUtilityManagerCs, IFloatingServerRepository
    {
        private readonly FloatingServerStore floatingServers = new FloatingServerStore("Cryptlex");

        protected override string SystemName => "Cryptlex";

        protected override string KeyPattern => "[A-Z0-9]{6}(-[A-Z0-9]{6}){5}";

        /// <summary>Days left that stand for a licence without an end.</summary>
        public static int GetLifetimeDaysLeft() => int.MaxValue;

        /// <summary>The stand-in licence server answers (and refuses) at once.</summary>
        public static CryptlexServerStateCs GetCryptlexServerState(bool update) => CryptlexServerStateCs.CryHealthy;

        /// <summary>The stand-in has no prompt table: the English text is returned.</summary>
        public string GetPrompt(int id, string fallback) => fallback;

        public bool Deactivate(string productId, ref string err)
        {
            err = NoActiveLicense("product " + productId);
            return false;
        }

        public bool IsAuthenticated() => false;

        public bool IsOffline() => false;

        public bool GetExistingUser(ref string user) => false;

        public string GetAuthenticatedUserName() => string.Empty;

        /// <summary>No user is stored, so there is nothing to clean up.</summary>
        public bool CleanupExistingAuthentication(ref string msg) => true;

        /// <summary>The stand-in has no licensing watcher to synchronise.</summary>
        public void ForceWatcherSync()
        {
        }

        public bool Authenticate(ref string msg)
        {
            msg = "The named-user sign-in service refused the sign-in: this stand-in signs nobody in.";
            return false;
        }

        public List<NamedUserLicenseDataCs> GetNamedUserLicenses() => new List<NamedUserLicenseDataCs>();

        /// <summary>Without a signed-in user there is no flush interval.</summary>
        public bool GetFlushDevicesInterval(ref int days) => false;

        public bool FlushAllDevices(ref int intervalDays, ref int daysUntilNext)
        {
            daysUntilNext = 0;
            return false;
        }

        public long GetNamedUserGraceSeconds() => 0;

        /// <summary>No named-user licence carries this key, so nothing changes.</summary>
        public void SetLicenseActive(string key, bool active)
        {
        }

        public bool ActivateNamedUserLicense(string productId, ref string err)
        {
            err = Refusal("named-user licence of product " + productId);
            return false;
        }

        public bool DeactivateNamedUserLicense(string productId, ref string err)
        {
            err = NoActiveLicense("product " + productId);
            return false;
        }

        /// <summary>Nothing is cached: every list is read afresh.</summary>
        public void Refresh()
        {
        }

        /// <summary>No response file was ever issued for this stand-in, so none is a valid Cryptlex response.</summary>
        public bool ValidateOfflineResponse(string path, ref string expiry) => false;

        public bool GenerateRequestFileForOfflineActivation(string key, string serial, string path) => WriteActivationRequest(key, serial, path);

        public bool GenerateRequestFileForOfflineDeactivation(string key, string serial, string path, string productId, ref string err)
        {
            err = NoActiveLicense("the activation key " + key);
            return false;
        }

        public LicenseSystem Type => LicenseSystem.Cryptlex;

        public IEnumerable<IFloatingServerData> GetFloatingServers() => floatingServers.GetFloatingServers();

        public bool RegisterFloatingServer(string serverName, string port, bool overwrite, bool testCheckout, out string error) => floatingServers.Register(serverName, port, overwrite, testCheckout, out error);

        public bool UnregisterFloatingServer(string serverName, string port) => floatingServers.Unregister(serverName, port);

        public bool IsServerInUse(string serverName, string port) => false;
    }
}
