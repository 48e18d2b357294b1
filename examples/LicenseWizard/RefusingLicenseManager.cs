// Stand-in for a host product's licence manager in front of a licence server: refuses every grant.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Windows;
using System.Xml.Linq;
using resourcesGui;
using resourcesGui.WelvidexLicenseWizard;

namespace LicenseWizardExample
{
    /// <summary>
    /// The host's licence manager, standing in for a licence server: it refuses every grant
    /// (activation online or offline, trial, named user, floating server) with an error message.
    /// What is no grant is done for real: offline request files, the countries list, trial codes.
    /// </summary>
    public class RefusingLicenseManager : ILicenseWrapperManager
    {
        public RefusingLicenseManager(int remainingDays)
        {
            this.remainingDays = remainingDays;
        }

        public bool ActivateLicenseOnline(string activationKey, string serialNumber, ref string errorMessage, ref int errorId)
        {
            return Refuse("activation of key '" + activationKey + "' (serial '" + serialNumber + "')", ref errorMessage);
        }

        public bool ActivateLicenseOffline(string responseFilePath, ref string errorMessage, ref int errorId)
        {
            return Refuse("offline response '" + responseFilePath + "'", ref errorMessage);
        }

        public bool ActivateTrial(string email, ref string errorMessage)
        {
            return Refuse("trial for " + email, ref errorMessage);
        }

        public bool ActivateNamedUserLicense(ref string errorMessage, ref int errorId)
        {
            return Refuse("named-user licence", ref errorMessage);
        }

        public bool ActivateASRTrial(ref string error)
        {
            return Refuse("trial", ref error);
        }

        public bool RegisterFloatingServer(string server, string port, bool bOverwrite, ref string strError)
        {
            return Refuse("seat from " + port + "@" + server, ref strError);
        }

        private static bool Refuse(string what, ref string errorMessage)
        {
            errorMessage = "The licence server refused the " + what + ".";
            return false;
        }

        public bool GenerateRequestFileForOfflineActivation(string activationKey, string serialNumber, string requestFilePath, ref string errorMessage)
        {
            try
            {
                new XElement("ActivationRequest",
                    new XElement("ActivationKey", activationKey),
                    new XElement("SerialNumber", serialNumber),
                    new XElement("Machine", Environment.MachineName)).Save(requestFilePath);
                return true;
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
            {
                errorMessage = e.Message;
                return false;
            }
        }

        /// <summary>
        /// Text of the host's own prompt table; this host has none, so the fallback is used, or the
        /// id's name where the library gives no fallback.
        /// </summary>
        public string Translate(int stringId, string fallback)
        {
            return string.IsNullOrEmpty(fallback) ? ((TranslatableStringIds)stringId).ToString() : fallback;
        }

        public string GetToken(int tokenId)
        {
            return tokenId == (int)TokenNames.REMAINING_DAYS ? remainingDays.ToString(CultureInfo.InvariantCulture) : null;
        }

        public bool GetCountries(ref List<CountryDataCs> countries)
        {
            // The countries this machine's cultures know.
            countries = CultureInfo.GetCultures(CultureTypes.SpecificCultures)
                .Select(culture => new RegionInfo(culture.Name))
                .GroupBy(region => region.TwoLetterISORegionName)
                .Select(group => group.First())
                .OrderBy(region => region.EnglishName)
                .Select((region, index) => new CountryDataCs { Id = index + 1, Name = region.EnglishName, Abbreviation = region.TwoLetterISORegionName })
                .ToList();
            return countries.Count > 0;
        }

        /// <summary>
        /// Stands in for the e-mail service: a new 6-digit code, shown instead of mailed.
        /// </summary>
        public bool SendTrialCode(UserInfoCs userInfo, bool isResend = false)
        {
            trialCode = RandomNumberGenerator.GetInt32(1000000).ToString("D6", CultureInfo.InvariantCulture);
            MessageBox.Show("Security code for " + userInfo.EMail + ": " + trialCode, "E-mail");
            return true;
        }

        public bool ValidateTrialCode(UserInfoCs userInfo, string trialCode, bool skipVerification, out string errorMessage)
        {
            bool valid = skipVerification || (this.trialCode != null && trialCode == this.trialCode);
            errorMessage = valid ? string.Empty : "The security code is not valid.";
            return valid;
        }

        public bool CheckServerPort(string serverPort, out string strError, out bool isFatalError)
        {
            // "port@server" with a port number.
            var parts = serverPort?.Split('@') ?? new string[0];
            bool valid = parts.Length == 2 && int.TryParse(parts[0], out int port) && port > 0 && port < 65536 && parts[1].Length > 0;
            strError = valid ? string.Empty : "Expected port@server.";
            isFatalError = false;
            return valid;
        }

        public bool IsArmProcessor()
        {
            return RuntimeInformation.ProcessArchitecture == Architecture.Arm64 || RuntimeInformation.ProcessArchitecture == Architecture.Arm;
        }

        public void LaunchServerAssignments()
        {
            MessageBox.Show("This host has no server assignment page.");
        }

        public bool IsFlexCut() { return false; }
        public bool IsAuthenticated() { return false; }
        public bool GetExistingUser(out string existingUser) { existingUser = string.Empty; return false; }
        public bool CheckCryptlexActivationKey(string key, bool allowNamedAccount) { return false; }
        public bool CheckFlexActivationKey(string key) { return false; }
        public bool IsLMLicenseConfigured() { return false; }
        public bool IsTrialAllowed() { return true; }
        public bool IsASRTrialAllowed() { return false; }
        public string GetCryptlexSerialNumber() { return string.Empty; }
        public bool ValidateCryptlexOfflineResponse(string responseFilePath, ref string responseExpirationDate) { return false; }
        public bool GetLastActivationKeyAndSerial(ref string key, ref string serial) { return false; }
        public bool IsValidLastDeactivatedKey(string key) { return false; }
        public string GetCryptlexOnPremiseServer() { return string.Empty; }
        public CryptlexServerStateCs GetCryptlexServerState(bool update) { return CryptlexServerStateCs.Healthy; }
        public bool IsUnreachableEmail(string email) { return false; }
        public bool UsesFlexForTrials() { return false; }
        public int GetTrialDuration() { return 15; }
        public int GetCloseToExpirationDays() { return 10; }
        public string GetRegistryPath() { return @"Software\Welvidex\License Manager\"; }
        public string GetDataCollectionRegistryKey() { return "DataCollection"; }

        private readonly int remainingDays;
        private string trialCode;
    }
}
