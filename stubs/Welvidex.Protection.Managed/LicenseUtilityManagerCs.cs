// Stand-in for the licence managers of Welvidex.Protection.Managed, the native licence library that
// 013 LicenseUtility (and 002 resourcesGui) are built over; the library is not in the tree.
// Like a licence server that grants nothing, every licence operation (online/offline activation,
// deactivation, return, named-user sign-in, flush of devices) is refused with an error text, and the
// lists hold what this stand-in has: no activated licence. Keys are checked against the key formats
// below, request files are really written, floating-server lists are really kept (FloatingServerStore).
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Xml.Linq;

namespace Welvidex.Protection.Managed
{
    public abstract class LicenseUtilityManagerCs
    {
        private static string lastKey;
        private static string lastSerial;

        protected int languageId = 9;

        /// <summary>Name of the licence system, used in messages.</summary>
        protected abstract string SystemName { get; }

        /// <summary>The key format of this licence system (upper-case groups separated by '-').</summary>
        protected abstract string KeyPattern { get; }

        /// <summary>Strict: the key must match the format exactly; otherwise case and surrounding blanks are ignored.</summary>
        public bool CheckKey(string key, bool strict)
        {
            if (key == null)
            {
                return false;
            }
            return strict
                ? Regex.IsMatch(key, "^" + KeyPattern + "$")
                : Regex.IsMatch(key.Trim(), "^" + KeyPattern + "$", RegexOptions.IgnoreCase);
        }

        public bool ActivateOnline(string key, string serial, ref string err)
        {
            lastKey = key;
            lastSerial = serial;
            err = Refusal("activation of " + key);
            return false;
        }

        public bool ActivateOffline(string responsePath, ref string err)
        {
            err = File.Exists(responsePath)
                ? Refusal("offline response " + Path.GetFileName(responsePath))
                : "The response file " + responsePath + " does not exist.";
            return false;
        }

        /// <summary>Nothing is ever activated by this stand-in.</summary>
        public IEnumerable<LicenseDataCs> GetAllActiveLicenses() => new List<LicenseDataCs>();

        public virtual List<LicenseDataCs> GetCloudFloatingLicenses() => new List<LicenseDataCs>();

        public void SetLanguage(int languageId)
        {
            this.languageId = languageId;
        }

        /// <summary>The key and serial of the last activation attempt in this process.</summary>
        public static bool GetLastActivationKeyAndSerial(ref string key, ref string serial)
        {
            if (string.IsNullOrEmpty(lastKey))
            {
                return false;
            }
            key = lastKey;
            serial = lastSerial;
            return true;
        }

        protected string Refusal(string what)
        {
            return $"The {SystemName} licence server refused the {what}: this stand-in grants no licence.";
        }

        protected string NoActiveLicense(string what)
        {
            return $"No active {SystemName} license has been found for {what}.";
        }

        /// <summary>Writes the request file that is sent to Welvidex for an offline activation.</summary>
        protected bool WriteActivationRequest(string key, string serial, string path)
        {
            new XDocument(new XElement("ActivationRequest",
                new XAttribute("system", SystemName),
                new XElement("ActivationKey", key),
                new XElement("SerialNumber", serial),
                new XElement("Computer", Environment.MachineName),
                new XElement("Created", DateTime.UtcNow.ToString("o")))).Save(path);
            return true;
        }
    }
}
