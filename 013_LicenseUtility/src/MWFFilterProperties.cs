/*
 * Holds the bindable state for filtering MWF licenses by year: a checkbox flag, a busy flag, a
 * search status text and a minimum and maximum year picked from a list of year strings. At
 * construction the year bounds are read from the current user's registry, falling back to the
 * previous and current year when a value is missing. Labels and messages are translated on every
 * read through the translator on the page data context passed in, so that context and its
 * navigator must not be null. Each setter raises a change notification under the property's own
 * name.
 */
using Welvidex.Protection.Managed;
using LicenseUtility.GUI;
using Microsoft.Win32;
using resourcesGui;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

namespace LicenseUtility
{
    public class MWFFilterProperties : DataContextBase
    {
        /// <summary>
        /// Backing fields; the constructor writes the year fields directly, so loading from the
        /// registry raises no change notifications.
        /// </summary>
        bool isFilterMWFLicensesChecked;
        bool isSearchingForMWFLicenses;
        string minYearMWFLicenses;
        string maxYearMWFLicenses;

        string searchLicenseInfo;

        LicenseManagerPageDataContext licenseManagerDataContext;

        public const string minYearKeyName = "minYearMWFLicense";
        public const string maxYearKeyName = "maxYearMWFLicense";
        public const string registryPath = @"Software\Welvidex\License Manager";
        public bool IsSearchingForMWFLicenses
        {
            get { return isSearchingForMWFLicenses; }
            set
            {
                isSearchingForMWFLicenses = value;
                FirePropertyChanged(nameof(IsSearchingForMWFLicenses));
            }
        }
        public string SearchLicenseInfo { get => searchLicenseInfo; set { searchLicenseInfo = value; FirePropertyChanged(nameof(SearchLicenseInfo)); } }
        /// <summary>
        /// One string per year from 2020 up to and including the current year; the count is current
        /// year minus 2019, so the list always ends with the current year.
        /// </summary>
        public List<string> MWFLicensesOptions { get; set; } = Enumerable.Range(2020, DateTime.Now.Year - 2019).Select(x => x.ToString()).ToList();
        public string MinYearMWFLicenses { get => minYearMWFLicenses; set { minYearMWFLicenses = value; FirePropertyChanged(nameof(MinYearMWFLicenses)); } }
        public string MaxYearMWFLicenses { get => maxYearMWFLicenses; set { maxYearMWFLicenses = value; FirePropertyChanged(nameof(MaxYearMWFLicenses)); } }
        public bool IsFilterMWFLicensesChecked { get => isFilterMWFLicensesChecked; set { isFilterMWFLicensesChecked = value; FirePropertyChanged(nameof(IsFilterMWFLicensesChecked)); } }
        public string StrFilterMWFLicenses => licenseManagerDataContext.NavigatorDataContext.Translator.Translate(TranslatableStringIds.stringFilterMWFLicenses, "Filter MWF licenses");
        public string StrFilterMWFLicensesTooltip => licenseManagerDataContext.NavigatorDataContext.Translator.Translate(TranslatableStringIds.stringFilterMWFLicensesDescription, @"Check to display older MWF licenses in the list below. When unchecked, only MWF licenses from the current and previous year are shown. MWF licenses are identified by having an Activation Code without a Serial Number.");

        public string StrAdditionalMWFLicensesFound => licenseManagerDataContext.NavigatorDataContext.Translator.Translate(TranslatableStringIds.stringAdditionalMWFLicensesFound, "Additional licenses have been found and added to the list.");

        public string StrNoAdditionalMWFLicensesFound => licenseManagerDataContext.NavigatorDataContext.Translator.Translate(TranslatableStringIds.stringNoAdditionalMWFLicensesFound, "No additional licenses were found.");

        public string StrFetchErrorAdditionalMWFLicenses => licenseManagerDataContext.NavigatorDataContext.Translator.Translate(TranslatableStringIds.stringFetchErrorAdditionalMWFLicenses, "Unable to retrieve license data. Please check your network and try again.");

        /// <summary>
        /// The translated word plus a trailing "..." added here, not by the translator.
        /// </summary>
        public string StrLoading => licenseManagerDataContext.NavigatorDataContext.Translator.Translate(TranslatableStringIds.stringAdditionalMWFLicensesLoading, "Loading") + "...";

        public MWFFilterProperties(LicenseManagerPageDataContext licenseManagerDataContext)
        {
            this.licenseManagerDataContext = licenseManagerDataContext;
            // Loads the interval before the first binding reads it; the results go to the fields,
            // not the setters.
            var (minYear, maxYear) = LoadMWFIntervalFromRegistry();
            minYearMWFLicenses = minYear;
            maxYearMWFLicenses = maxYear;
            // Uses the setter, so the empty initial text raises a change notification.
            SearchLicenseInfo = string.Empty;
        }
        private static (string, string) LoadMWFIntervalFromRegistry()
        {
            // OpenSubKey returns null when the key is absent, and the defaults are then used as
            // they are.
            RegistryKey rKey = Registry.CurrentUser.OpenSubKey(registryPath);
            var defaultMinYear = (DateTime.Now.Year - 1).ToString();
            var defaultMaxYear = DateTime.Now.Year.ToString();
            if (rKey != null)
            {
                var rKeyMinYear = rKey.GetValue(minYearKeyName);
                var rKeyMaxYear = rKey.GetValue(maxYearKeyName);
                // The key is disposed once both values are read; they are already in local
                // variables.
                rKey.Dispose();
                // Each bound falls back on its own, so a stored minimum with no stored maximum
                // still yields the current year as the maximum; any stored value type is turned
                // into text with ToString.
                defaultMinYear = rKeyMinYear != null ? rKeyMinYear.ToString() : defaultMinYear;
                defaultMaxYear = rKeyMaxYear != null ? rKeyMaxYear.ToString() : defaultMaxYear;
            }
            return (defaultMinYear, defaultMaxYear);
        }
    }
}
