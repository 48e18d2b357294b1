/*
 * A license list row for cloud floating and Welroza data that adds an active flag and a fetched
 * flag, both copied from the data once in the constructor; Enabled is the inverse of Active.
 */
using Welvidex.Protection.Managed;
using resourcesGui;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// Generic item for a cloud floating license
    /// </summary>
    public class CloudFloatingLicenseListItem : LicenseListItem
    {
        public CloudFloatingLicenseListItem(ITranslator translator, LicenseDataCs licenseData) : base(translator, licenseData)
        {
            // The base constructor has already filled the shared columns by this point; data of
            // any other type leaves active false and fetched true.
            if (licenseData is CloudFloatingLicenseDataCs cloudLicenseData)
            {
                active = cloudLicenseData.active;
                fetched = cloudLicenseData.fetched;
            }
            else if (licenseData is WelrozaLicenseDataCs welrozaLicenseData)
            {
                active = welrozaLicenseData.active;
            }
        }

        public bool Enabled
        {
            get
            {
                return !active;
            }
        }

        public bool Active
        {
            get
            {
                return active;
            }

            set
            {
                FirePropertiesChanged();
            }
        }
        public bool IsFetched => fetched;

        bool active = false;
        /// <summary>
        /// Defaults to true, so Welroza and other data count as fetched.
        /// </summary>
        bool fetched = true;
    }
}
