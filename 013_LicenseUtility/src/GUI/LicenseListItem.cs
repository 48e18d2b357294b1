/*
 * Turns one LicenseDataCs record into display strings for a license list row: product id and name,
 * serial number, key, days left, expiration date and license type, plus which licensing system the
 * record belongs to. All of that conversion runs once in the constructor. After that, the settable
 * properties only store new values and raise change notifications, and IsExpired and
 * ExpirationDateColor are recomputed from the stored expiration text on each read.
 * GetProductDisplayName is public and static, so it can be called without building a row.
 */
using System;
using Welvidex.Protection.Managed;
using resourcesGui;

namespace LicenseUtility.GUI
{
    public class LicenseListItem : DataContextBase
    {
        public LicenseListItem(ITranslator translator, LicenseDataCs licenseData)
        {
            // Stored first because GetLicenseTypeString, called later in this constructor, reads
            // the field rather than the parameter.
            this.translator = translator;

            // A product id is set only for Cryptlex, QLM and Welroza data; other types leave it
            // null.
            if (licenseData is CryptlexLicenseDataCs cryptlexLicenseData)
            {
                productId = cryptlexLicenseData.productId;
            }
            else if (licenseData is QlmLicenseDataCs qlmLicenseData)
            {
                productId = qlmLicenseData.productId;
            }
            else if (licenseData is WelrozaLicenseDataCs welrozaLicenseData)
            {
                productId = welrozaLicenseData.productId;
            }

            // Passing the translator lets trial data get its translated tag in the name; the data
            // itself must not be null here, since the next line reads serialNumber directly.
            productName = GetProductDisplayName(licenseData, translator);
            serialNumber = licenseData.serialNumber;
            activationKey = licenseData.key;

            int daysLeft = licenseData.GetDaysLeft();

            // Every system is compared with the Cryptlex lifetime value, but only Cryptlex, QLM
            // and Welroza show it as "Lifetime". Flex shows the raw number.
            bool isLifetimeDaysLeft = daysLeft == CryptlexLicenseUtilityManagerCs.GetLifetimeDaysLeft();

            // DaysLeft and ExpirationDate both get the same translated lifetime text; the fallback
            // "Lifetime" does not parse as a date, so IsExpired is false and the color is green.
            if (isLifetimeDaysLeft && (licenseData.IsCryptlex() || licenseData.IsQlm() || licenseData.IsWelroza()))
            {
                this.daysLeft = expirationDate = translator.Translate(TranslatableStringIds.StrLifetime, "Lifetime");
            }
            else
            {
                // A value of 30 is shown as "30", and negative values keep their minus sign.
                this.daysLeft = daysLeft.ToString();
                this.expirationDate = licenseData.GetExpirationDate();

                // Text that parses with the current culture is rewritten as day, abbreviated month
                // name and four-digit year; text that does not parse is kept exactly as
                // GetExpirationDate returned it.
                if (DateTime.TryParse(expirationDate, out DateTime expirationDay))
                {
                    this.expirationDate = expirationDay.ToString("dd-MMM-yyyy");
                }
            }

            // Set from the license mode here, but replaced by the trial tag below when isTrial is
            // set.
            this.licenseType = GetLicenseTypeString(licenseData.licenseMode);

            // The first matching check wins; data matching none of them leaves licenseSystem at
            // the enum's default value, and only the Cryptlex branch can set isTrial.
            if (licenseData.IsCryptlex())
            {
                licenseSystem = LicenseSystem.Cryptlex;
                // set to true or false depending on the individual license
                isTrial = (licenseData as CryptlexLicenseDataCs)?.trial ?? false;
            }
            else if (licenseData.IsFlex())
            {
                licenseSystem = LicenseSystem.Flex;
            }
            else if (licenseData.IsQlm())
            {
                licenseSystem = LicenseSystem.Qlm;
            }
            else if (licenseData.IsWelroza())
            {
                licenseSystem = LicenseSystem.Welroza;
            }

            // For trials the type column shows the trial tag instead of the license mode.
            if (isTrial)
            {
                this.licenseType = GetStrTrial(translator);
            }
        }

        /// <summary>
        /// A release version of "0" is shown as "DTS", so product "X" with release "0" gives "X
        /// DTS". Cryptlex trials use the product name plus the trial tag, with no release. Other
        /// Cryptlex licenses use the version name if it is not blank, else the product name, plus
        /// the release. Welroza uses the product name alone.
        /// </summary>
        public static string GetProductDisplayName(LicenseDataCs licenseData, ITranslator translator = null)
        {
            // Null data yields an empty release and reaches the last branch, where null plus " "
            // gives a single space; that space is returned because the fallback check is false for
            // null.
            string releaseVersion = licenseData?.releaseVersion ?? String.Empty;
            if (releaseVersion == "0")
            {
                releaseVersion = "DTS";
            }

            string displayName;

            if (licenseData is CryptlexLicenseDataCs cryptlexLicenseDataCs)
            {
                if (cryptlexLicenseDataCs.trial)
                {
                    displayName = cryptlexLicenseDataCs.productName;
                    // Without a translator a trial name is just the product name, with no tag and
                    // no release.
                    if (translator != null)
                    {
                        displayName += " " + GetStrTrial(translator);
                    }
                }
                else
                {
                    // For example, a version name "V" with release "2" gives "V 2"; a blank
                    // version name switches to productName.
                    displayName = (String.IsNullOrWhiteSpace(cryptlexLicenseDataCs.productVersionName)
                              ? cryptlexLicenseDataCs.productName
                              : cryptlexLicenseDataCs.productVersionName) + " " + releaseVersion;
                }
            }
            else if (licenseData is WelrozaLicenseDataCs)
            {
                displayName = licenseData.productName;
            }
            else
            {
                displayName = licenseData?.productName + " " + releaseVersion;
            }

            // The raw product name replaces a blank result only in the cases
            // ShouldDisplayOnlyProductName accepts.
            if (String.IsNullOrWhiteSpace(displayName) && ShouldDisplayOnlyProductName(licenseData))
            {
                displayName = licenseData.productName;
            }

            return displayName;
        }

        static bool ShouldDisplayOnlyProductName(LicenseDataCs licenseData)
        {
            // True only for named-user data that is not active or cloud floating data that is not
            // fetched; null or any other type gives false.
            if (licenseData is NamedUserLicenseDataCs namedUserLicenseDataCs && !namedUserLicenseDataCs.active)
            {
                return true;
            }

            if (licenseData is CloudFloatingLicenseDataCs cloudFloatingLicenseDataCs && !cloudFloatingLicenseDataCs.fetched)
            {
                return true;
            }

            return false;
        }

        static string GetStrTrial(ITranslator translator)
        {
            // A null translator gives an empty string, so callers get no tag rather than an
            // exception.
            return translator?.Translate(TranslatableStringIds.StrTrialTag, "Trial") ?? String.Empty;
        }

        /// <summary>
        /// Each settable property stores the value without checks and raises a change notification
        /// for itself.
        /// </summary>
        public string ProductId
        {
            get
            {
                return productId;
            }

            set
            {
                productId = value;
                FirePropertyChanged(nameof(ProductId));
            }
        }

        public string ProductName
        {
            get
            {
                return productName;
            }

            set
            {
                productName = value;
                FirePropertyChanged(nameof(ProductName));
            }
        }

        public string SerialNumber
        {
            get
            {
                return serialNumber;
            }

            set
            {
                serialNumber = value;
                FirePropertyChanged(nameof(SerialNumber));
            }
        }

        public string ActivationKey
        {
            get
            {
                return activationKey;
            }

            set
            {
                activationKey = value;
                FirePropertyChanged(nameof(ActivationKey));
            }
        }
        public string DaysLeft
        {
            get
            {
                return daysLeft;
            }

            set
            {
                daysLeft = value;
                FirePropertyChanged(nameof(DaysLeft));
            }
        }

        public bool IsExpired
        {
            get
            {
                // False for blank or unparseable text such as the lifetime label; otherwise the
                // date is compared with the current local time, so a date-only value, which parses
                // to midnight, counts as expired from the start of that day.
                return !String.IsNullOrWhiteSpace(expirationDate) && DateTime.TryParse(expirationDate, out DateTime resultDate) && resultDate < DateTime.Now;
            }
        }

        public string ExpirationDate
        {
            get
            {
                return expirationDate;
            }

            set
            {
                expirationDate = value;
                // IsExpired and ExpirationDateColor are derived from this field, so their
                // notifications are raised as well.
                FirePropertiesChanged(nameof(IsExpired), nameof(ExpirationDateColor));
                FirePropertyChanged(nameof(ExpirationDate));
            }
        }

        public System.Windows.Media.Brush ExpirationDateColor
        {
            get
            {
                // Green unless IsExpired, so unparseable or lifetime text also shows green.
                if (!IsExpired)
                {
                    return System.Windows.Media.Brushes.Green;
                }

                return System.Windows.Media.Brushes.Red;
            }
        }

        public string LicenseType
        {
            get
            {
                return licenseType;
            }

            set
            {
                licenseType = value;
                FirePropertyChanged(nameof(LicenseType));
            }
        }

        /// <summary>
        /// Read-only; decided once in the constructor from the Cryptlex trial flag.
        /// </summary>
        public bool IsTrial
        {
            get
            {
                return isTrial;
            }
        }

        /// <summary>
        /// These compare against the single system chosen in the constructor, so at most one of
        /// them is true.
        /// </summary>
        public bool IsFlex
        {
            get
            {
                return licenseSystem == LicenseSystem.Flex;
            }
        }

        public bool IsCryptlex
        {
            get
            {
                return licenseSystem == LicenseSystem.Cryptlex;
            }
        }

        public bool IsQlm
        {
            get
            {
                return licenseSystem == LicenseSystem.Qlm;
            }
        }

        public bool IsWelroza
        {
            get
            {
                return licenseSystem == LicenseSystem.Welroza;
            }
        }

        string GetLicenseTypeString(LicenseModeCs licenseType)
        {
            switch (licenseType)
            {
                case LicenseModeCs.Demo:
                    return translator.Translate(TranslatableStringIds.StrLicenseModeDemo, "Demo");

                case LicenseModeCs.Evaluation:
                    return translator.Translate(TranslatableStringIds.StrLicenseModeEval, "Evaluation");

                case LicenseModeCs.Educational:
                    return translator.Translate(TranslatableStringIds.StrLicenseModeAcademic, "Educational");

                case LicenseModeCs.Commercial:
                    return translator.Translate(TranslatableStringIds.StrLicenseModeCommercial, "Commercial");

                case LicenseModeCs.Reseller:
                    return translator.Translate(TranslatableStringIds.StrLicenseModeReseller, "Reseller");

                case LicenseModeCs.Internal:
                    return translator.Translate(TranslatableStringIds.StrLicenseModeInternal, "Internal");

                case LicenseModeCs.Home:
                    return translator.Translate(TranslatableStringIds.StrLicenseModeHome, "Home Use");

                // Modes outside the listed cases give an untranslated "-".
                default:
                    return "-";
            }
        }

        private ITranslator translator;
        private LicenseSystem licenseSystem;

        private string productId;
        private string productName;
        private string serialNumber;
        private string activationKey;
        private string daysLeft;
        private string expirationDate;
        private string licenseType;
        private bool isTrial = false;
    }
}
