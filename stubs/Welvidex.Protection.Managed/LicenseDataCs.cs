// Stand-in for the licence-data types of Welvidex.Protection.Managed (the library itself is not in the tree).
// Only the members LicenseUtility reads. The stand-in managers never create any: nothing is activated here.
using System;
using System.Globalization;
using resourcesGui;

namespace Welvidex.Protection.Managed
{
    public enum LicenseModeCs { Demo, Evaluation, Educational, Commercial, Reseller, Internal, Home }

    /// <summary>State of the Cryptlex licence server as last seen; CryFailure means it could not be reached.</summary>
    public enum CryptlexServerStateCs { CryUnknown, CryHealthy, CryFailure }

    /// <summary>One licence as a licence system reports it.</summary>
    public class LicenseDataCs
    {
        public string serialNumber;
        public string key;
        public string productName;
        public string releaseVersion;
        public LicenseModeCs licenseMode;
        /// <summary>Empty for a licence that never expires.</summary>
        public string expirationDate = string.Empty;

        private readonly LicenseSystem system;

        public LicenseDataCs(LicenseSystem system)
        {
            this.system = system;
        }

        public string GetExpirationDate() => expirationDate;

        /// <summary>Whole days until the expiration date; a licence without one gets the lifetime value.</summary>
        public int GetDaysLeft()
        {
            if (!DateTime.TryParse(expirationDate, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime expiry))
            {
                return CryptlexLicenseUtilityManagerCs.GetLifetimeDaysLeft();
            }
            return (int)Math.Floor((expiry - DateTime.Now).TotalDays);
        }

        public bool IsCryptlex() => system == LicenseSystem.Cryptlex;
        public bool IsFlex() => system == LicenseSystem.Flex;
        public bool IsQlm() => system == LicenseSystem.Qlm;
        public bool IsWelroza() => system == LicenseSystem.Welroza;
    }

    public class CryptlexLicenseDataCs : LicenseDataCs
    {
        public string productId;
        public string productVersionName;
        public bool trial;

        public CryptlexLicenseDataCs() : base(LicenseSystem.Cryptlex) { }
    }

    /// <summary>A Cryptlex licence assigned to the signed-in named user.</summary>
    public class NamedUserLicenseDataCs : CryptlexLicenseDataCs
    {
        public bool active;
    }

    /// <summary>A Cryptlex licence leased from a cloud floating pool.</summary>
    public class CloudFloatingLicenseDataCs : CryptlexLicenseDataCs
    {
        public bool active;
        public bool fetched;
    }

    public class QlmLicenseDataCs : LicenseDataCs
    {
        public string productId;
        public int majorVersion;
        public int minorVersion;

        public QlmLicenseDataCs() : base(LicenseSystem.Qlm) { }
    }

    public class WelrozaLicenseDataCs : LicenseDataCs
    {
        public string productId;
        public bool active;
        public bool cloudFloating;

        public WelrozaLicenseDataCs() : base(LicenseSystem.Welroza) { }
    }
}
