// Stand-ins for the QLM and Welroza licence managers of Welvidex.Protection.Managed (see LicenseUtilityManagerCs.cs).
namespace Welvidex.Protection.Managed
{
    public class QlmLicenseUtilityManagerCs : LicenseUtilityManagerCs
    {
        protected override string SystemName => "QLM";

        protected override string KeyPattern => "[A-Z0-9]{5}(-[A-Z0-9]{5}){4}";

        /// <summary>
        /// Looks for further MWF licences in the year range the licence manager stored; the stand-in's
        /// licence server holds none in any year, so none is found.
        /// </summary>
        public bool ApplyMWFInterval() => false;

        public bool Deactivate(string productId, int major, int minor, string key, ref string err)
        {
            err = NoActiveLicense($"product {productId} {major}.{minor}");
            return false;
        }
    }

    public class WelrozaLicenseUtilityManagerCs : LicenseUtilityManagerCs
    {
        protected override string SystemName => "Welroza";

        protected override string KeyPattern => "WR(-[A-Z0-9]{5}){4}";

        public bool Deactivate(string productId, ref string err)
        {
            err = NoActiveLicense("product " + productId);
            return false;
        }
    }
}
