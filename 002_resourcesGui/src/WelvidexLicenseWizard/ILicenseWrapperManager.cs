/*
 * Declares the license types and GUI actions a license wizard works with, and the manager
 * interface it uses. Through that interface the wizard activates licenses online, offline, as
 * trials or for named users, checks keys and server ports, and reads settings such as trial length
 * and registry paths. Many operations return a bool for success and pass error text back through
 * ref or out strings, and some also return an error number.
 */
using System.Collections.Generic;
namespace resourcesGui.WelvidexLicenseWizard
{
    public enum LicenseType
    {
        Standalone,
        Network,
        Trial,
        Evaluation,
        NamedUser,
        Unknown,
    }

    public enum RequiredGUIActionFromFlex
    {
        /// <summary>
        /// Values are set explicitly, so casts to and from int keep these numbers even if members
        /// are reordered.
        /// </summary>
        None = 0,
        StartWizard = 1,
        ActivateStandalone = 2,
        ActivateNetwork = 3,
        RequestEvaluation = 4,
        RequestTrial = 5,
        RequestLicense = 6
    }

    public interface ILicenseWrapperManager
    {
        bool IsFlexCut();
        /// <summary>
        /// errorMessage and errorId are ref parameters, so callers must assign them before the call
        /// and can read whatever the implementation writes.
        /// </summary>
        bool ActivateLicenseOnline(string activationKey, string serialNumber, ref string errorMessage, ref int errorId);
        bool ActivateLicenseOffline(string responseFilePath, ref string errorMessage, ref int errorId);
        /// <summary>
        /// Pairs with ActivateLicenseOffline, which takes a response file path where this method
        /// takes a request file path.
        /// </summary>
        bool GenerateRequestFileForOfflineActivation(string activationKey, string serialNumber, string requestFilePath, ref string errorMessage);
        bool ActivateTrial(string email, ref string errorMessage);
        bool ActivateNamedUserLicense(ref string errorMessage, ref int errorId);
        bool IsAuthenticated();
        bool GetExistingUser(out string existingUser);
        bool RegisterFloatingServer(string server, string port, bool bOverwrite, ref string strError);
        bool CheckCryptlexActivationKey(string key, bool allowNamedAccount);

        bool CheckFlexActivationKey(string key);
        /// <summary>
        /// Two out values keep the error text apart from whether the error is fatal, and an
        /// implementation must assign both before it returns.
        /// </summary>
        bool CheckServerPort(string serverPort, out string strError, out bool isFatalError);
        string Translate(int stringId, string fallback);
        string GetToken(int tokenId);
        void LaunchServerAssignments();
        bool IsLMLicenseConfigured();
        bool IsTrialAllowed();
        bool IsASRTrialAllowed();
        string GetCryptlexSerialNumber();
        /// <summary>
        /// The expiration date comes back as a ref string rather than as a date type.
        /// </summary>
        bool ValidateCryptlexOfflineResponse(string responseFilePath, ref string responseExpirationDate);
        bool GetLastActivationKeyAndSerial(ref string key, ref string serial);
        bool IsValidLastDeactivatedKey(string key);
        string GetCryptlexOnPremiseServer();
        CryptlexServerStateCs GetCryptlexServerState(bool update);
        /// <summary>
        /// The list is passed by ref, so an implementation may replace the caller's list instance
        /// instead of only filling it.
        /// </summary>
        bool GetCountries(ref List<CountryDataCs> countries);
        /// <summary>
        /// isResend is optional and defaults to false.
        /// </summary>
        bool SendTrialCode(UserInfoCs userInfo, bool isResend=false);
        bool IsUnreachableEmail(string email);
        bool ActivateASRTrial(ref string error);
        bool IsArmProcessor();
        bool UsesFlexForTrials();
        int GetTrialDuration();
        /// <summary>
        /// errorMessage is an out parameter, so it is assigned on every normal return, whether the
        /// result is true or false.
        /// </summary>
        bool ValidateTrialCode(UserInfoCs userInfo, string trialCode, bool skipVerification, out string errorMessage);
        int GetCloseToExpirationDays();
        string GetRegistryPath();
        string GetDataCollectionRegistryKey();
    }
}
