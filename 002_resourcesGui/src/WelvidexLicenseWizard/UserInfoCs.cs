/*
 * Holds the user registration form for the license wizard as bindable properties, along with
 * translated labels and required-field checks. Each mandatory field's setter notifies both the
 * field and its matching Required flag, so a bound indicator refreshes as the user types. The
 * constructor loads the country list through the wizard data and clears the selection; picking a
 * country then fills Country, CountryAbbreviation and InfoEmail. Validate checks the mandatory
 * fields and records a failed attempt in InvalidatedAtLeastOnce, which a view can combine with the
 * Required flags to show the marker only after a first failed try.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// C# version of UserInfo.cs/UserInfo.cpp
    /// </summary>
    public class UserInfoCs : DataContextBase
    {
        #region Private members
        /// <summary>
        /// Supplies both the translations and the country list; when it is null, the Str properties
        /// return null and Countries stays unset.
        /// </summary>
        private LicenseWizardData licenseWizardData;
        private ObservableCollection<CountryDataCs> countries;
        private CountryDataCs selectedCountry;

        private string country = String.Empty;
        private string company = String.Empty;
        private string name = String.Empty;
        private string surname = String.Empty;
        private string address = String.Empty;
        private string city = String.Empty;
        private string region = String.Empty;
        private string zip = String.Empty;
        private string email = String.Empty;
        private string phone = String.Empty;
        private string fax = String.Empty;
        private string seller = String.Empty;
        private string activity = String.Empty;
        private string license = String.Empty;
        private string infoEmail = String.Empty;
        private string countryAbbreviation = String.Empty;
        private bool isStudent = false;
        private bool isTrial = false;
        private string additionalInfo = String.Empty;

        /// <summary>
        /// It's “true” only if the user tried to validate the form at least once but it was unsuccessful.
        /// This is to prevent the “*required” indicator to be displayed for required fields if the user didn’t try to validate the form at least once.
        /// </summary>
        private bool invalidatedAtLeastOnce = false;
        #endregion

        #region Public properties
        /// <summary>
        /// Each mandatory setter also names its Required property, because that flag is computed
        /// from the field and has no setter of its own to announce a change.
        /// </summary>
        public string Country { get => country; set { country = value; FirePropertiesChanged("Country", "CountryRequired"); } }
        public string Company { get => company; set { company = value; FirePropertiesChanged("Company", "CompanyRequired"); } }
        public string Name { get => name; set { name = value; FirePropertiesChanged("Name", "NameRequired"); } }
        public string Surname { get => surname; set { surname = value; FirePropertiesChanged("Surname", "SurnameRequired"); } }
        public string Address { get => address; set { address = value; FirePropertiesChanged("Address", "AddressRequired"); } }
        public string City { get => city; set { city = value; FirePropertiesChanged("City", "CityRequired"); } }
        /// <summary>
        /// Region, Zip and Fax have no Required flag, so their setters fire only their own name.
        /// </summary>
        public string Region { get => region; set { region = value; FirePropertyChanged("Region"); } }
        public string Zip { get => zip; set { zip = value; FirePropertyChanged("Zip"); } }
        public string EMail { get => email; set { email = value; FirePropertiesChanged("EMail", "EmailRequired"); } }
        public string Phone { get => phone; set { phone = value; FirePropertiesChanged("Phone", "PhoneRequired"); } }
        public string Fax { get => fax; set { fax = value; FirePropertyChanged("Fax"); } }
        
        public string Seller { get => seller; set { seller = value; FirePropertyChanged("Seller"); } }
        public string Activity { get => activity; set { activity = value; FirePropertyChanged("Activity"); } }
        public string License { get => license; set { license = value; FirePropertyChanged("License"); } }
        public string InfoEmail { get => infoEmail; set { infoEmail = value; FirePropertyChanged("InfoEmail"); } }
        public string CountryAbbreviation { get => countryAbbreviation; set { countryAbbreviation = value; FirePropertyChanged("CountryAbbreviation"); } }
        public bool IsTrial { get => isTrial; set { isTrial = value; FirePropertyChanged("IsTrial"); } }
        public string AdditionalInfo { get => additionalInfo; set { additionalInfo = value; FirePropertyChanged("AdditionalInfo"); } }
        public ObservableCollection<CountryDataCs> Countries { get => countries; set { countries = value; FirePropertyChanged("Countries"); } }

        public CountryDataCs SelectedCountry
        {
            get => selectedCountry;
            set
            {
                // The field is stored and announced before the derived fields are set, so their
                // setters run when SelectedCountry already returns the new entry.
                selectedCountry = value;
                FirePropertyChanged("SelectedCountry");

                // A null country clears all three derived fields to empty strings instead of
                // leaving stale values; each goes through its property, so setting Country also
                // refreshes CountryRequired.
                Country = selectedCountry?.Name ?? String.Empty;
                CountryAbbreviation = selectedCountry?.Abbreviation ?? String.Empty;
                InfoEmail = selectedCountry?.Email ?? String.Empty;
            }
        }

        public bool IsStudent { get => isStudent; set { isStudent = value; FirePropertyChanged("IsStudent"); } }
        #endregion

        #region Computed properties

        #region Mandatory fields
        public bool NameRequired
        {
            // Whitespace counts as empty: a Name of "  " makes NameRequired true, and Validate
            // then fails.
            get { return String.IsNullOrWhiteSpace(name); }
        }
        public bool SurnameRequired
        {
            get { return String.IsNullOrWhiteSpace(surname); }
        }
        public bool EmailRequired
        {
            get { return String.IsNullOrWhiteSpace(email); }
        }
        public bool PhoneRequired
        {
            get { return String.IsNullOrWhiteSpace(phone); }
        }
        public bool CompanyRequired
        {
            get { return String.IsNullOrWhiteSpace(company); }
        }
        public bool CityRequired
        {
            get { return String.IsNullOrWhiteSpace(city); }
        }
        public bool CountryRequired
        {
            get { return String.IsNullOrWhiteSpace(country); }
        }
        public bool AddressRequired
        {
            get { return String.IsNullOrWhiteSpace(address); }
        }

        public bool InvalidatedAtLeastOnce
        {
            // Validate only ever sets this to true; a later successful validation leaves it
            // unchanged, so the markers stay enabled from then on.
            get => invalidatedAtLeastOnce;
            set
            {
                invalidatedAtLeastOnce = value;
                FirePropertyChanged("InvalidatedAtLeastOnce");
            }
        }
        #endregion

        #region String resources
        public string StrName
        {
            // With licenseWizardData null, the ?. operator yields null rather than the fallback
            // text; the fallback reaches Translate only when the wizard data is present.
            get => licenseWizardData?.Translate(TranslatableStringIds.Name, "Name");
        }
        public string StrSurname
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.Surname, "Surname");
        }
        public string StrEmail
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.Email, "E-mail");
        }
        public string StrPhoneNumber
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.PhoneNumber, "Phone number");
        }
        public string StrCompany
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.Company, "Company");
        }
        public string StrAreYouStudent
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.AreYouStudent, "Are you a student?");
        }
        public string StrCity
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.City, "City");
        }
        public string StrZipCode
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.ZipCode, "Zip code");
        }
        public string StrCountry
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.Country, "Country");
        }
        public string StrAddress
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.Address, "Address");
        }
        public string StrOptional
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.Optional, "optional");
        }
        public string StrRequired
        {
            get => licenseWizardData?.Translate(TranslatableStringIds.Required, "*required");
        }
        #endregion

        #endregion

        #region Constructors
        public UserInfoCs(LicenseWizardData licenseWizardData)
        {
            this.licenseWizardData = licenseWizardData;

            List<CountryDataCs> localCountries = null;

            // With no wizard data the ?. makes this null == true, which is false, so the branch is
            // skipped and Countries stays null; it is also skipped when GetCountries returns
            // false.
            if (licenseWizardData?.LicenseWrapperManager.GetCountries(ref localCountries) == true)
            {
                // The list filled through the ref argument is copied into an ObservableCollection
                // so that the country picker can bind to it.
                Countries = new ObservableCollection<CountryDataCs>(localCountries);
            }

            // Assigning null through the property rather than the field clears Country,
            // CountryAbbreviation and InfoEmail and fires their notifications, so the form starts
            // with no country and CountryRequired true.
            SelectedCountry = null;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Validates the user form and checks that all mandatory fields are properly filled.
        /// </summary>
        /// <returns>`true` if the form is properly filled, `false` otherwise.</returns>
        public bool Validate()
        {
            // The fields checked are Name, Surname, EMail, Phone, Company and Country; for
            // example, a blank Phone makes PhoneRequired true, so result is false.
            bool result = !NameRequired && !SurnameRequired && !EmailRequired && !PhoneRequired && !CompanyRequired && !CountryRequired;
            if (!result)
            {
                // The flag is set only on failure, so a passing form leaves it as it was.
                InvalidatedAtLeastOnce = true;
            }
            return result;
        }
        #endregion
    }
}
