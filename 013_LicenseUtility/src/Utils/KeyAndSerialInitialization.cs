using Welvidex.Protection.Managed;
using System.Collections.Generic;

namespace LicenseUtility.Utils
{
    /// <summary>
    /// Provides the last stored license key and serial number.
    /// </summary>
    public static class KeyAndSerialInitialization
    {
        /// <summary>
        /// Retrieves the last stored Activation Key and Serial Number,
        /// provided that they do not belong to a license that is already active in any of the given services.
        /// </summary>
        public static bool InitLastKeyAndSerial(IEnumerable<LicenseUtilityManagerCs> services, out string activationKey, out string serialNumber)
        {
            string lastKey = null;
            string lastSerial = null;
            activationKey = null;
            serialNumber = null;

            // With no stored key and serial, nothing is prefilled.
            if (!LicenseUtilityManagerCs.GetLastActivationKeyAndSerial(ref lastKey, ref lastSerial))
            {
                return false;
            }
            // Do not initialize with an already active license
            bool isAlreadyActive = false;
            foreach (var service in services)
            {
                foreach (var lic in service.GetAllActiveLicenses())
                {
                    // Both values must match exactly, compared case-sensitively.
                    if (lic.serialNumber == lastSerial && lic.key == lastKey)
                    {
                        // This flag is true when the stored pair is already
                        // active, which blocks prefilling it.
                        isAlreadyActive = true;
                        break;
                    }
                }
                if (isAlreadyActive)
                {
                    break;
                }
            }
            if (!isAlreadyActive)
            {
                activationKey = lastKey;
                serialNumber = lastSerial;
                return true;
            }
            return false;
        }
    }
}
