/*
 * A list row for a named-user license whose Active toggle is delegated to the owning license
 * manager page: the setter asks the parent to apply the change and updates and notifies only when
 * that call reports success.
 */
using Welvidex.Protection.Managed;
using resourcesGui;
using System.Windows.Media.TextFormatting;

namespace LicenseUtility.GUI
{
    public class NamedUserLicenseListItem : LicenseListItem
    {
        public bool Active
        {
            get
            {
                return active;
            }

            set
            {
                if (active != value)
                {
                    // A missing parent counts as failure, so the value stays unchanged; setting
                    // the current value does nothing.
                    bool ok = parent?.SetNamedUserLicenseActive(this, value) ?? false;

                    if (ok)
                    {
                        active = value;
                        FirePropertyChanged(nameof(Active));
                    }
                }
            }
        }

        public string StrUseHereTooltip
        {
            get
            {
                return parent?.StrUserHereTooltip;
            }
        }

        public NamedUserLicenseListItem(ITranslator translator, NamedUserLicenseDataCs licenseData, LicenseManagerPageDataContext parent)
            : base(translator, licenseData)
        {
            active = licenseData?.active ?? false;
            this.parent = parent;
        }

        bool active = false;
        LicenseManagerPageDataContext parent;
    }
}
