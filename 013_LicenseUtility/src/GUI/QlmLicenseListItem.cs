/*
 * Extends a license list row with the QLM major and minor version numbers, read once from the
 * license data's majorVersion and minorVersion when the row is built and exposed through read-only
 * properties.
 */
using Welvidex.Protection.Managed;
using resourcesGui;

namespace LicenseUtility.GUI
{
    public class QlmLicenseListItem : LicenseListItem
    {
        public int Major
        {
            get
            {
                return major;
            }
        }

        public int Minor
        {
            get
            {
                return minor;
            }
        }

        private int major = 0;
        private int minor = 0;

        public QlmLicenseListItem(ITranslator translator, QlmLicenseDataCs licenseData) : base(translator, licenseData)
        {
            major = licenseData?.majorVersion ?? 0;
            minor = licenseData?.minorVersion ?? 0;
        }
    }
}
