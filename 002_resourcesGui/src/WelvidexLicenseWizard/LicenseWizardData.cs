/*
 * Acts as the single data context behind every window of a license wizard. It holds the wizard's
 * state: license type, online or offline mode, key and serial, remaining days, the last activation
 * error and the trial-verification data. It exposes translated labels and command objects for
 * binding, and it moves between windows by closing one and opening the next with ShowDialog. Start
 * picks the first window from the trial and expiry state, and InitCommands builds only the
 * commands that fit the window currently held in CurrentWindow. Next, Back, Finish and the launch
 * methods branch on the runtime type of that window and pass all license work to the
 * ILicenseWrapperManager given to the constructor, which may be null.
 */
using resourcesGui.Network;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Threading;

namespace resourcesGui.WelvidexLicenseWizard
{
    public class LicenseWizardData : DataContextBase, ITranslator
    {
        /// <summary>
        /// Lets a manager supply the registry subkey under the current user; with no manager, or a
        /// manager that returns null, the built-in default path is used.
        /// </summary>
        private static string GetRegistryPath(ILicenseWrapperManager manager = null)
        {
            return manager?.GetRegistryPath() ?? @"Software\Welvidex\License Manager\";
        }

        /// <summary>
        /// Same override rule as GetRegistryPath, applied to the name of the registry value that
        /// stores the data-collection consent.
        /// </summary>
        private static string GetDataCollectionKey(ILicenseWrapperManager manager = null)
        {
            return manager?.GetDataCollectionRegistryKey() ?? "DataCollection";
        }

        /// <summary>
        /// Both are seeded by the constructor; their setters raise change notifications so bound
        /// headings follow later changes.
        /// </summary>
        private string applicationName = string.Empty;
        private string applicationVersion = string.Empty;
        /// <summary>
        /// Read only by InitCustomImage, which turns the path into customImage or falls back to the
        /// embedded banner.
        /// </summary>
        private string customImagePath = null;
        private ImageSource customImage = null;
        /// <summary>
        /// Read from whichever window currentWindow holds at the moment, so it follows navigation;
        /// it is empty while no window has been assigned.
        /// </summary>
        public string Title => currentWindow?.GetTitle() ?? string.Empty;
        public string ApplicationName
        {
            get
            {
                return applicationName;
            }
            set
            {
                this.applicationName = value;
                this.FirePropertyChanged("ApplicationName");
            }
        }

        public string ApplicationVersion
        {
            get
            {
                return applicationVersion;
            }
            set
            {
                this.applicationVersion = value;
                this.FirePropertyChanged("ApplicationVersion");
            }
        }

        /// <summary>
        /// Filled by InitCustomImage, which the constructor does not call; the setter stores the
        /// image without raising a change notification.
        /// </summary>
        public ImageSource CustomImage { 
            get
            {
                return customImage;
            }
            set
            {
                this.customImage = value;
            }
        }
        /// <summary>
        /// The window that the navigation methods close and replace. After Close it still refers to
        /// the closed window until a new one is assigned, and LaunchLicenseActivation relies on
        /// that to test what the previous window was.
        /// </summary>
        private LicenseWizardBaseWindow currentWindow = null;

        public LicenseWizardBaseWindow CurrentWindow
        {
            get
            {
                return currentWindow;
            }
            set
            {
                this.currentWindow = value;
            }
        }

        private const int defaultTrialDuration = 15;

        /// <summary>
        /// Trial length in days, replaced in the constructor by the manager's GetTrialDuration. It
        /// feeds the loading-circle math, the half-way test in StartsWithTrialActivatedWindow and
        /// the {0} slot of several trial labels.
        /// </summary>
        private int trialDuration = 15;

        /// <summary>
        /// Upper bound, in days, of the close-to-expiration range; replaced by
        /// GetCloseToExpirationDays when a manager is present.
        /// </summary>
        private int closeToExpirationDays = 10;

        /// <summary>
        /// A negative count means the trial has ended (see EndOfTrial). It is set from the
        /// REMAINING_DAYS token at construction and reset to trialDuration after a successful trial
        /// activation.
        /// </summary>
        private int remainingDays = 0;

        public int RemainingDays
        {
            get
            {
                return remainingDays;
            }
            // Every flag and label computed from remainingDays is named in the notification below,
            // so a new property derived from the day count must be added to that list or its
            // binding will not refresh.
            set
            {
                this.remainingDays = value;
                this.FirePropertiesChanged("RemainingDays", "CloseToExpiration", "CloseToEvaluationEnd", "StrInfoAboutRemainingTime", "StrContactWelvidex", "StartsWithCloseToExpirationWindow", "EndOfTrial");
            }
        }

        /// <summary>
        /// Assigned only in the constructor, so the expired-based labels change only through the
        /// day count and the trial flag.
        /// </summary>
        private bool expired = false;

        public bool Expired
        {
            get
            {
                return expired;
            }
        }

        /// <summary>
        /// With closeToExpirationDays = 10, a count of 7 gives true, while 12 and -1 give false; an
        /// expired license is never counted here, whatever the count.
        /// </summary>
        public bool CloseToExpiration
        {
            get
            {
                return (!Expired) && (remainingDays <= closeToExpirationDays) && (remainingDays >= 0);
            }
        }

        /// <summary>
        /// Narrows CloseToExpiration to trial or evaluation licenses; a commercial license close to
        /// expiry gives false.
        /// </summary>
        public bool CloseToEvaluationEnd
        {
            get
            {
                return CloseToExpiration && currentlyUnderTrialOrEvaluation;
            }
        }
        /// <summary>
        /// Zero days is not the end here, although StrFirstTrialWindowLine and
        /// StrSecondTrialWindowLine already use their end-of-trial texts at zero.
        /// </summary>
        public bool EndOfTrial
        {
            get
            {
                return remainingDays < 0;
            }
                
        }
        /// <summary>
        /// True for every trial or evaluation, whatever the day count, so Start has to test
        /// StartsWithTrialActivatedWindow first or the trial-activated window would never open at
        /// startup.
        /// </summary>
        public bool StartsWithCloseToExpirationWindow
        {
            get
            {
                return Expired || CloseToExpiration || CurrentlyUnderTrialOrEvaluation;
            }
        }

        /// <summary>
        /// Uses integer division: with trialDuration = 15 the threshold is 7, so 8 remaining days
        /// gives true and 7 gives false.
        /// </summary>
        public bool StartsWithTrialActivatedWindow
        {
            get
            {
                return currentlyUnderTrialOrEvaluation && (remainingDays > (trialDuration / 2));
            }
        }

        /// <summary>
        /// Ordinal, case-sensitive substring test on applicationName; it switches support links and
        /// blanks StrOurSupportTeams.
        /// </summary>
        public bool IsIdeateApplication
        {
            get
            {
                return applicationName.Contains("Ideate");
            }
        }

        /// <summary>
        /// Only stored and notified in this class; none of the navigation methods read it.
        /// </summary>
        private CloseToExpirationAction closeToExpirationAction = CloseToExpirationAction.None;

        public CloseToExpirationAction CloseToExpirationAction
        { 
            get 
            {
                return closeToExpirationAction; 
            } 
            set 
            {
                this.closeToExpirationAction = value;
                this.FirePropertiesChanged("CloseToExpirationAction");
            } 
        }

        /// <summary>
        /// Fixed at construction; it selects trial or commercial wording throughout and feeds
        /// CloseToEvaluationEnd and the choice of start window.
        /// </summary>
        private bool currentlyUnderTrialOrEvaluation = false;
        public bool CurrentlyUnderTrialOrEvaluation
        {
            get
            {
                return currentlyUnderTrialOrEvaluation;
            }
        }

        /// <summary>
        /// False when there is no manager. Next on the registration form sends a plain, non-trial
        /// evaluation request only while this is false.
        /// </summary>
        public bool IsTrialAllowed
        {
            get
            {
                return licenseManager?.IsTrialAllowed() ?? false;
            }
        }

        /// <summary>
        /// True when there is no manager at all, or when the manager reports no LM license
        /// configured.
        /// </summary>
        public bool IsNetworkAllowed
        {
            get
            {
                return licenseManager == null || !licenseManager.IsLMLicenseConfigured();
            }
        }

        private string activationKey = string.Empty;
        private bool hasFlexKey = false;
        /// <summary>
        /// Setting a key also updates hasFlexKey, which UsingFlex reads while Type is still
        /// Unknown.
        /// </summary>
        public string ActivationKey
        {
            get
            {
                return activationKey;
            }
            set
            {
                // Surrounding whitespace from a pasted key is removed before the key is stored and
                // checked.
                this.activationKey = value.Trim();
                // The check runs on the trimmed key at every assignment, and UsingFlex is notified
                // with ActivationKey because its value can change here.
                this.hasFlexKey = licenseManager?.CheckFlexActivationKey(this.activationKey) ?? false;
                this.FirePropertiesChanged("ActivationKey", "UsingFlex");
            }
        }

        private string serialNumber = string.Empty;

        public string SerialNumber
        {
            get
            {
                return serialNumber;
            }
            set
            {
                // Trimmed for the same reason as the activation key, before online activation or
                // the offline request file use it.
                this.serialNumber = value.Trim();
                this.FirePropertyChanged("SerialNumber");
            }
        }

        /// <summary>
        /// Created once by the constructor with this instance and the two server repositories;
        /// LaunchRegisterServer refreshes it and RegisterFloatingServer saves through it.
        /// </summary>
        private readonly FloatingServerWorkflow floatingServerWorkflow;
        public FloatingServerWorkflow FloatingServerWorkflow => floatingServerWorkflow;

        public bool IsSignInAllowed
        {
            get
            {
                // Needs a manager and either an active authentication or a stored user; the out
                // value of GetExistingUser is discarded because only its success matters.
                return licenseManager != null && (licenseManager.IsAuthenticated() || licenseManager.GetExistingUser(out _));
            }
        }

        private LicenseType type = LicenseType.Unknown;

        public LicenseType Type
        {
            get
            {
                return type;
            }
            set
            {
                // Network and UsingFlex are both computed from type, so they are notified together
                // with Type.
                type = value;
                this.FirePropertiesChanged("Type", "UsingFlex", "Network");
            }
        }

        public bool Network => type == LicenseType.Network;

        /// <summary>
        /// Online by default; switched through OfflineActivation from the bound choice on the
        /// activation window.
        /// </summary>
        private ActivationType activationType = ActivationType.Online;

        public ActivationType ActivationType
        {
            get
            {
                return activationType;
            }
            set
            {
                activationType = value;
                this.FirePropertiesChanged("ActivationType", "OfflineActivation");
            }
        }

        public bool OfflineActivation
        {
            get
            {
                return activationType == ActivationType.Offline;
            }
            set
            {
                // The assignment goes through ActivationType only on a real change, so
                // re-selecting the current mode raises no notifications.
                ActivationType type = value ? ActivationType.Offline : ActivationType.Online;
                if (type != activationType)
                {
                    ActivationType = type;
                }
            }
        }

        /// <summary>
        /// Chosen on the window that opens when the server cannot be reached, and read by Next to
        /// retry, write a request file or give up.
        /// </summary>
        private BadConnectionOptions badConnectionOption = BadConnectionOptions.None;

        public BadConnectionOptions BadConnectionOption
        {
            get
            {
                return badConnectionOption;
            }
            set
            {
                badConnectionOption = value;
                this.FirePropertyChanged("BadConnectionOption");
            }
        }

        /// <summary>
        /// Set from the save dialog in GenerateRequestForOfflineActivation just before the request
        /// file is written to that path.
        /// </summary>
        private string requestFilePath = string.Empty;

        public string RequestFilePath
        {
            get
            {
                return requestFilePath;
            }
            set
            {
                this.requestFilePath = value;
                this.FirePropertyChanged("RequestFilePath");
            }
        }

        private string responseFilePath = string.Empty;
        /// <summary>
        /// Filled by the manager through a ref argument whenever ResponseFilePath is set; Next
        /// parses it to warn that an offline license cannot be returned before that date.
        /// </summary>
        private string responseExpirationDate = string.Empty;
        private bool hasFlexXmlResponse = false;

        public string ResponseFilePath
        {
            get
            {
                return responseFilePath;
            }
            set
            {
                this.responseFilePath = value;
                // Cleared first so that a file yielding no date does not keep the date of an
                // earlier file.
                responseExpirationDate = string.Empty;
                // A blank path short-circuits before the manager is called. hasFlexXmlResponse
                // becomes true only for a non-blank path whose validation call returns false.
                hasFlexXmlResponse = !string.IsNullOrWhiteSpace(responseFilePath) && !licenseManager.ValidateCryptlexOfflineResponse(responseFilePath, ref responseExpirationDate);
                this.FirePropertyChanged("ResponseFilePath");
            }
        }

        public bool UsingFlex
        {
            get
            {
                // Network, evaluation and trial licenses always count; a Standalone or NamedUser
                // type never does, even when hasFlexKey is true, and Unknown counts only with a
                // key the manager recognised.
                return (type == LicenseType.Network || type == LicenseType.Evaluation ||
                        type == LicenseType.Trial || (type == LicenseType.Unknown && hasFlexKey));
            }
        }

        /// <summary>
        /// Set by Activate, ActivateTrial and the server-registration callback; cleared by Cancel
        /// and by the give-up branches of Next. It gates the back, activate and register-server
        /// commands and the StrBack label.
        /// </summary>
        private bool activated = false;

        public bool Activated
        {
            get
            {
                return activated;
            }
            set
            {
                this.activated = value;
                this.FirePropertyChanged("Activated");
            }
        }

        /// <summary>
        /// Starts true. It becomes false after a failed Activate or a successful server
        /// registration, and Back reads it to choose the retry window before setting it back to
        /// true.
        /// </summary>
        private bool failedRegisterServer = true;

        private RequiredGUIActionFromFlex requiredGUIActionFromFlex = RequiredGUIActionFromFlex.None;

        public RequiredGUIActionFromFlex RequiredGUIActionFromFlex
        {
            get
            {
                return requiredGUIActionFromFlex;
            }
            set
            {
                this.requiredGUIActionFromFlex = value;
                // Any action other than None publishes this instance through the static
                // LastWizardData; setting None empties that static slot.
                lastWizardData = value != RequiredGUIActionFromFlex.None ? this : null;
                this.FirePropertyChanged("RequiredGUIActionFromFlex");
            }
        }

        /// <summary>
        /// Returns the form email wrapped as " (email)." with a leading space and trailing period,
        /// shortening addresses longer than 40 characters.
        /// </summary>
        public string DisplayEmail
        {
            get
            {
                string email = userInfo?.EMail ?? string.Empty;
                // Shortening applies only to a non-blank address with an @ and a length above 40;
                // a 40-character address is shown whole.
                if (!string.IsNullOrWhiteSpace(email) && email.Contains("@") && email.Length > 40)
                {
                    int at = email.IndexOf('@');
                    string local = email.Substring(0, at);
                    string domain = email.Substring(at + 1);
                    // The local part is cut so that it plus "...@" plus the domain is 40
                    // characters: with the domain "example.org" (11 characters) the suffix is 15,
                    // so the first 25 characters of the local part are kept.
                    int len = 40 - ("...@" + domain).Length;
                    // A domain of 36 characters or more leaves no room, and only "...@" plus the
                    // domain is shown.
                    return len > 0 ? $" ({local.Substring(0, len)}...@{domain})." : $" (...@{domain}).";
                }
                return $" ({email}).";
            }
        }

        /// <summary>
        /// May be null. Many calls below use ?. with a false or empty default, so without a manager
        /// activation and trial attempts simply report failure.
        /// </summary>
        private ILicenseWrapperManager licenseManager = null;

        public ILicenseWrapperManager LicenseWrapperManager
        {
            get
            {
                return this.licenseManager;
            }
        }

        /// <summary>
        /// Rebuilt by InitCommands for each window; a null command means that button has no action,
        /// which the Has* properties expose for binding.
        /// </summary>
        private MVVMCommand cancelCommand;
        private MVVMCommand nextCommand;
        private MVVMCommand backCommand;
        private MVVMCommand finishCommand;
        private MVVMCommand activateLicenseCommand;
        private MVVMCommand registerServerCommand;
        private MVVMCommand resendCodeCommand;
        private MVVMCommand contactUsNowCommand;
        private MVVMCommand generateRequestCommand;
        private MVVMCommand loadResponseCommand;
        private MVVMCommand trialCommand;
        private MVVMCommand namedUserCommand;

        public MVVMCommand CancelCommand
        {
            get
            {
                return cancelCommand;
            }
        }

        public MVVMCommand NextCommand
        {
            get
            {
                return nextCommand;
            }
        }

        public MVVMCommand BackCommand
        {
            get
            {
                return backCommand;
            }
        }

        public MVVMCommand FinishCommand
        {
            get
            {
                return finishCommand;
            }
        }

        public MVVMCommand TrialCommand
        {
            get
            {
                return this.trialCommand;
            }
        }

        public MVVMCommand NamedUserCommand
        {
            get
            {
                return this.namedUserCommand;
            }
        }

        public MVVMCommand ActivateLicenseCommand
        {
            get
            {
                return this.activateLicenseCommand;
            }
        }

        public MVVMCommand RegisterServerCommand
        {
            get
            {
                return this.registerServerCommand;
            }
        }

        public MVVMCommand ContactUsNowCommand
        {
            get
            {
                return contactUsNowCommand;
            }
        }

        public MVVMCommand ResendCodeCommand
        {
            get
            {
                return resendCodeCommand;
            }
        }

        public bool HasCancelCommand { get { return cancelCommand != null; } }
        public bool HasNextCommand { get { return nextCommand != null; } }
        public bool HasBackCommand { get { return backCommand != null; } }
        public bool HasFinishCommand { get { return finishCommand != null; } }
        public bool HasTrialCommand { get { return trialCommand != null; } }
        public bool HasNamedUserCommand { get { return namedUserCommand != null; } }
        /// <summary>
        /// Never null for binding; HasActivationError treats a whitespace-only message as no error.
        /// </summary>
        public string ActivationErrorMessage { get { return activationErrorMessage ?? string.Empty; } }
        public bool HasActivationError { get { return !string.IsNullOrWhiteSpace(activationErrorMessage); } }
        public CryptlexActivationErrorIds ActivationErrorId { get { return activationErrorId; } }
        public MVVMCommand GenerateRequestCommand { get { return generateRequestCommand; } }
        public MVVMCommand LoadResponseCommand { get { return loadResponseCommand; } }

        /// <summary>
        /// Uses manager token 16 when it is a non-empty string and otherwise a fixed link; the type
        /// pattern also rejects a null token.
        /// </summary>
        public string AdvanceInstallationLink => licenseManager.GetToken(16) is string token && !string.IsNullOrEmpty(token) ? token : "https://vendor.example/advance-installation/";

        /// <summary>
        /// Picks the support address with the same application-name test as IsIdeateApplication.
        /// </summary>
        public string AdvanceSupportLink => IsIdeateApplication ? "https://support.partner.example/" : "https://vendor.example/uk/resources/";

        public string IdeateSupportLink => "mailto:support@vendor.example";

        public string AdvantageLink => "https://portal.vendor.example";

        /// <summary>
        /// Created in the constructor with a back-reference to this instance; holds the
        /// registration form fields, including the email used for trials and by DisplayEmail.
        /// </summary>
        private UserInfoCs userInfo = null;

        public UserInfoCs UserInfo
        {
            get
            {
                return this.userInfo;
            }
        }

        /// <summary>
        /// Filled by the manager through ref in Activate; reset to null before each activation and
        /// before each server registration so an older message does not linger.
        /// </summary>
        private string activationErrorMessage = null;
        private CryptlexActivationErrorIds activationErrorId = CryptlexActivationErrorIds.LA_OK;

        /// <summary>
        /// Shared state for the verification screen: entered code, attempt count, resend countdown
        /// and lockout countdown, including the two DispatcherTimer instances started from this
        /// class.
        /// </summary>
        private TrialValidationData trialValidationData = null;
        public TrialValidationData TrialValidationData
        {
            get 
            { 
                return this.trialValidationData; 
            }
        }

        /// <summary>
        /// The one static slot shared by all instances; it holds whichever instance last set a
        /// RequiredGUIActionFromFlex other than None.
        /// </summary>
        private static LicenseWizardData lastWizardData = null;
        public static LicenseWizardData LastWizardData
        {
            get { return lastWizardData; }
        }

        /// <summary>
        /// Static, so it calls the path helpers without a manager and therefore always uses the
        /// default registry path and value name.
        /// </summary>
        public static bool EnabledTracking
        {
            get
            {
                string registryPath = GetRegistryPath();
                string dataCollectionKey = GetDataCollectionKey();

                using (var key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(registryPath))
                {
                    var val = key?.GetValue(dataCollectionKey);
                    // Only a value that parses as the integer 1 counts as consent; a missing
                    // subkey, a missing value or any other content reads as false.
                    if (val != null && int.TryParse(val.ToString(), out int value) && value == 1)
                        return true;
                }
                return false;
            }
            set
            {
                string registryPath = GetRegistryPath();
                string dataCollectionKey = GetDataCollectionKey();

                // CreateSubKey opens the subkey or creates it when absent, so the setter also
                // works on a first run; the DWORD 1 or 0 it writes matches what the getter parses.
                using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(registryPath))
                    key.SetValue(dataCollectionKey, value ? 1 : 0, Microsoft.Win32.RegistryValueKind.DWord);
            }
        }

        /// <summary>
        /// Each Str property asks Translate for a string id with a fallback text; several fallbacks
        /// are empty strings, and placeholders such as &lt;SOFTWARE_NAME&gt; are left in the text
        /// as given.
        /// </summary>
        public string StrCancel => Translate(TranslatableStringIds.Cancel, "Cancel");

        /// <summary>
        /// The label follows the window: "Continue" for a trial on the registration form, "Send
        /// Form" for an evaluation request, "Verify" on the code window, and "Next" elsewhere.
        /// </summary>
        public string StrNext
        {
            get
            {
                string text = string.Empty;
                if (currentWindow is EvaluationRequestWindow)
                {
                    if (type == LicenseType.Trial)
                    {
                        text = Translate(TranslatableStringIds.ActivateTrial, "Continue");
                    }
                    else
                    {
                        text = Translate(TranslatableStringIds.SendForm, "Send Form");
                    }
                }
                else if (currentWindow is TrialVerificationWindow)
                {
                    text = Translate(TranslatableStringIds.Verify, "Verify");
                }
                else
                {
                    text = Translate(TranslatableStringIds.Next, "Next");
                }
                return text;
            }
        }

        public string StrBack
        {
            get
            {
                // "Try again" appears only on a failed result window, the same case in which
                // InitCommands creates a back command that Back treats as a retry.
                if (currentWindow is ActivationResultWindow && !Activated)
                {
                    return Translate(TranslatableStringIds.TryAgain, "Try again");
                }
                return Translate(TranslatableStringIds.Previous, "Previous");
            }
        }

        public string StrLicenseInstallationCenter => Translate(TranslatableStringIds.LicenseInstallationCenter, "License installation center");
        public string StrAlreadyHaveKey => Translate(TranslatableStringIds.AlreadyHaveKey, "Already have an activation key?");
        public string StrActivateYourLicense => Translate(TranslatableStringIds.ActivateYourLicense, "Activate your license");
        public string StrConnectToLicenseServer => Translate(TranslatableStringIds.ConnectToLicenseServer, "Connect to your network license server");
        public string StrWantToInstallTrial => Translate(TranslatableStringIds.WantToInstallTrial, "Want to install your <SOFTWARE_NAME> trial?");
        /// <summary>
        /// With trialDuration = 15 the fallback reads "Install trial license (15 days)"; the count
        /// is inserted into the translated text as well.
        /// </summary>
        public string StrInstallTrialLicense => string.Format(Translate(TranslatableStringIds.InstallTrialLicense, "Install trial license ({0} days)"), trialDuration);
        public string StrSignInWithWelvidexAccount => Translate(TranslatableStringIds.SignInWithWelvidexAccount, "Sign in with Welvidex Account");
        public string StrSignInWithWelvidexAccountTooltip => Translate(TranslatableStringIds.SignInWithWelvidexAccountTooltip, "Sign in to your Welvidex account by entering your unique username and password to access the licenses assigned to your Welvidex account by your adminstrator.");
        public string StrFinish => Translate(TranslatableStringIds.Finish, "Finish");
        public string StrWelcomeToInstallationProcess => Translate(TranslatableStringIds.WelcomeToInstallationProcess, "");
        public string StrNodeLocked => Translate(TranslatableStringIds.NodeLockedActivation, "");
        public string StrNetwork => Translate(TranslatableStringIds.NetworkActivation, "");
        public string StrTrial => Translate(TranslatableStringIds.TrialActivation, "");
        public string StrProductName => Translate(TranslatableStringIds.ProductName, "");
        public string StrCompleteInformation => Translate(TranslatableStringIds.CompleteInformation, "Complete your information:");
        public string StrRequestEvaluation => Translate(TranslatableStringIds.RequestEvaluation, "I want to request a 30 days evaluation");
        public string StrNeedAssistance => Translate(TranslatableStringIds.NeedAssistence, "");
        public string StrQuestions => Translate(TranslatableStringIds.QuestionsAboutSoftware, "Questions about your software?");
        public string StrContactReseller => Translate(TranslatableStringIds.ContactReseller, "");
        public string StrContact => Translate(TranslatableStringIds.Contact, "or contact");
        /// <summary>
        /// Blank for applications matched by IsIdeateApplication, whose support text comes from
        /// StrIdeateLink instead.
        /// </summary>
        public string StrOurSupportTeams => IsIdeateApplication ? string.Empty : Translate(TranslatableStringIds.OurSupportTeams, "our support teams.");
        public string StrWannaLeave => Translate(TranslatableStringIds.WannaLeave, "");
        public string StrOnlineActivation => Translate(TranslatableStringIds.OnlineActivation, "");
        public string StrRegisterLicenseServer => Translate(TranslatableStringIds.RegisterLicenseServer, "");
        public string StrOfflineActivation => Translate(TranslatableStringIds.OfflineActivation, "");
        /// <summary>
        /// Joins two separately translated strings with a line break.
        /// </summary>
        public string StrOnlineActivationDetails => Translate(TranslatableStringIds.NodeLockedActivation, "") + Environment.NewLine + Translate(TranslatableStringIds.IfYouHaveAquired, "");
        public string StrOfflineActivationDetails => Translate(TranslatableStringIds.OfflineActivationDetails, "");
        public string StrSerialNumber => Translate(TranslatableStringIds.SerialNumber, "");
        public string StrActivationKey => Translate(TranslatableStringIds.ActivationKey, "");
        public string StrConnectionFailed => Translate(TranslatableStringIds.ConnectionFailed, "");
        public string StrWannaTryOffline => Translate(TranslatableStringIds.StrWannaTryOffline, "");
        public string StrRetryConnection => Translate(TranslatableStringIds.RetryConnection, "");
        public string StrGenerateOfflineRequest => Translate(TranslatableStringIds.GenerateOfflineRequest, "");
        public string StrLicenseProperlyInstalled => Translate(TranslatableStringIds.LicenseProperlyInstalled, "Your license <ACTIVATED_PROD_NAME><ACTIVATED_PROD_VER> <SERIAL_NUMBER> has been properly installed.\n<SOFTWARE_NAME> <SOFTWARE_VERSION> will start automatically if it is covered by the license you've just activated.");

        public string StrLicenseEndsSoon
        {
            get
            {
                // Trial and evaluation users get the evaluation wording; all others get the
                // commercial license text.
                if (currentlyUnderTrialOrEvaluation)
                {
                    return Translate(TranslatableStringIds.EvaluationEndsSoon, "Your evaluation license will end in <REMAINING_DAYS> days.");
                }
                return Translate(TranslatableStringIds.LicenseEndsSoon, "");
            }
        }

        /// <summary>
        /// The string id is chosen by the trial flag, so the same property serves both kinds of
        /// license.
        /// </summary>
        public string StrLicenseExpired => Translate(currentlyUnderTrialOrEvaluation ? TranslatableStringIds.EvaluationExpired : TranslatableStringIds.LicenseExpired, "");
        public string StrWelcome => Translate(TranslatableStringIds.Welcome, "");
        public string StrHopeEvaluationIsPositive => Translate(TranslatableStringIds.HopeEvaluationIsPositive, "We hope your evaluation is positive. Please, take a look at the available documentation \r\non the <COMPANY_NAME> website <WEB_LINK_COMPANY> \r\nor contact your reseller for more information.");

        public string StrContactWelvidex
        {
            get
            {
                // Expired trial: invite to contact a dealer. Expired commercial: empty. Active
                // commercial: contact quickly. Active trial: empty.
                if (Expired)
                {
                    if (currentlyUnderTrialOrEvaluation)
                    {
                        return Translate(TranslatableStringIds.InviteToContactDealer, "");
                    }
                }
                else if (!currentlyUnderTrialOrEvaluation)
                {
                    return Translate(TranslatableStringIds.ContactWelvidexQuickly, "");
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Chooses between the expired text and the ends-soon text on Expired alone, whatever the
        /// day count.
        /// </summary>
        public string StrInfoAboutRemainingTime => Expired ? StrLicenseExpired : StrLicenseEndsSoon;
        public string StrActivate => Translate(TranslatableStringIds.WantToActivate, "I want to activate my license");
        public string StrRequestLicense => Translate(TranslatableStringIds.RequestLicense, "");

        public string StrLaunchSoftware
        {
            get
            {
                if (currentlyUnderTrialOrEvaluation)
                {
                    return Translate(TranslatableStringIds.ContinueEvaluation, "I want to continue evaluating <SOFTWARE_NAME>");
                }
                return Translate(TranslatableStringIds.LaunchSoftware, "");
            }
        }

        public string StrLicenseActivationFailed => Translate(TranslatableStringIds.LicenseActivationFailed, "License activation failed.");

        public string StrLicenseActivationFailedWithError
        {
            get
            {
                // This error id marks a license that was activated but does not cover the running
                // release, so the heading says that activation succeeded.
                if (activationErrorId == CryptlexActivationErrorIds.LA_E_RELEASE_VERSION_NOT_ALLOWED)
                {
                    return Translate(TranslatableStringIds.LicenseActivationSucceededBut, "License activation succeeded but the application cannot run:");
                }
                return Translate(TranslatableStringIds.LicenseActivationFailedWithError, "License activation failed with the following error message:");
            }
        }

        public string StrInstallTemporaryLicense => Translate(TranslatableStringIds.InstallTemporaryLicense, "");
        public string StrOfflineActivationWarning => Translate(TranslatableStringIds.OfflineActivationWarning, "Should you choose to activate this license offline, you won't be able to return it until this date:");
        public string StrDoYouWishToActivate => Translate(TranslatableStringIds.DoYouWishToActivate, "Do you wish to activate?");
        public string StrRegistrationForm => Translate(TranslatableStringIds.RegistrationForm, "Registration Form");
        public string StrPleaseFillAllRequiredFields => Translate(TranslatableStringIds.PleaseFillAllRequiredFields, "You still have unfilled required fields. You will have to fill them before proceeding.");
        /// <summary>
        /// With trialDuration = 15 the fallback reads "...it lasts 15 days. Do you want to
        /// proceed?".
        /// </summary>
        public string StrProceedWithActivateTrial => string.Format(Translate(TranslatableStringIds.ProceedWithActivateTrial, "Trial license can be installed only once and it lasts {0} days. Do you want to proceed?"), trialDuration);
        public string StrTrialActivationFailed => Translate(TranslatableStringIds.TrialActivationFailed, "Trial activation failed with the following error:");
        public string StrLicenseServer => Translate(TranslatableStringIds.RegisterLicenseServer, "");
        public string StrWelcomeTo => Translate(TranslatableStringIds.WelcomeTo, "Welcome to");
        public string StrExcitedToOffer => string.Format(Translate(TranslatableStringIds.ExcitedToOffer, "We're excited to offer you a {0} days free trial of <SOFTWARE_NAME>"), trialDuration);
        public string StrAccessToFeatures => Translate(TranslatableStringIds.AccessToFeatures, "During your trial period, you'll have access to all our features and top-notch support from our teams.");
        public string StrDiscover => Translate(TranslatableStringIds.Discover, "Discover how <SOFTWARE_NAME> can enhance your design process and bring your ideas to life.");
        public string StrExcited => Translate(TranslatableStringIds.Excited, "We're excited to have you on board!");
        public string StrGreeting => Translate(TranslatableStringIds.Greeting, "The <SOFTWARE_NAME> team");
        public string StrNameOfProduct => Translate(TranslatableStringIds.NameOfProduct, "<SOFTWARE_NAME> ");
        public string StrCompanyName => Translate(TranslatableStringIds.CompanyName, "<COMPANY_NAME> ");

        public string StrRunFreeTrial
        {
            get
            {
                // "Run free trial" for trial or evaluation licenses, plain "Run" otherwise.
                if (CurrentlyUnderTrialOrEvaluation)
                {
                    return Translate(TranslatableStringIds.RunFreeTrial, "Run free trial");
                }
                return Translate(TranslatableStringIds.Run, "Run");
            }
        }

        public string StrDaysLeft => Translate(TranslatableStringIds.DaysLeft, "");
        public string StrWelcomeBackTo => Translate(TranslatableStringIds.WelcomeBackTo, "Welcome back to <SOFTWARE_NAME>");
        public string StrContactUsNow => Translate(TranslatableStringIds.ContactUsNow, "Contact us now");
        public string StrHaveAQuestion => Translate(TranslatableStringIds.HaveAQuestion, "Have a question?");
        public string StrVisit => Translate(TranslatableStringIds.Visit, "Visit");
        public string StrOurHelpPages => Translate(TranslatableStringIds.OurHelpPages, "our help pages");
        public string StrActivateLicenseTooltip => Translate(TranslatableStringIds.ActivateLicenseTooltip, "Activate your purchased Welvidex product by filling out the serial number and activation code.");
        public string StrActivateLicenseConnectedToInternet => Translate(TranslatableStringIds.ActivateLicenseConnectedToInternet, "Please make sure that your computer is connected to the Internet for this operation. For Offline activation, please use the License Utility application.");
        public string StrConnectToServerTooltip => Translate(TranslatableStringIds.ConnectToServerTooltip, "Connect to a server to use a license seat from the available license pool. This requires providing the name of the machine on which the License Server is installed and the port number.");
        public string StrMakeSureYouAreHaveNetworkAccess => Translate(TranslatableStringIds.MakeSureYouAreHaveNetworkAccess, "Please make sure that your computer has network access.");
        public string StrInstallTrialTooltip => Translate(TranslatableStringIds.InstallTrialTooltip, "Activate a free trial of the full application version by filling out the registration form.");
        public string StrMakeSureYouAreConnected => Translate(TranslatableStringIds.MakeSureYouAreConnected, "Please make sure that your computer is connected to the Internet.");
        public string StrSubmit => Translate(TranslatableStringIds.Submit, "Submit");
        public string StrRequestHasBeenSent => Translate(TranslatableStringIds.RequestHasBeenSent, "Thank you for your inquiry. Your request has been sent to our team and we will be in touch with you shortly.");
        public string StrSecurityCodeSent => Translate(TranslatableStringIds.SecurityCodeSent, "A security code has been sent to your email");
        public string StrInvalidEmail => Translate(TranslatableStringIds.InvalidEmail, "Invalid email address");
        /// <summary>
        /// -3 shows "0" and 7 shows "7 " with a trailing space; 0 is not EndOfTrial and so shows "0
        /// ".
        /// </summary>
        public string StrRemainingDays => EndOfTrial ? "0" : remainingDays.ToString() + " ";

        /// <summary>
        /// Zero or fewer days gives a thank-you line, trial or commercial. A commercial license
        /// with days left, or a trial with 1 to 4 days, gets the final-stretch line, and a trial
        /// with 5 or more days gets the half-way line: a trial with 3 days gives final-stretch,
        /// with 8 gives half-way.
        /// </summary>
        public string StrFirstTrialWindowLine
        {
            get
            {
                if (RemainingDays <= 0)
                {
                    if (CurrentlyUnderTrialOrEvaluation)
                    {
                        return Translate(TranslatableStringIds.ThankYouForExploring, "Thank you for exploring <SOFTWARE_NAME> during your Free Trial!");
                    }
                    return Translate(TranslatableStringIds.ThankYouForExploringCommercial, "Thank you for exploring <SOFTWARE_NAME>!");
                }
                if (!CurrentlyUnderTrialOrEvaluation || (RemainingDays < 5 && RemainingDays >= 1))
                {
                    return Translate(TranslatableStringIds.FiveDaysRemaining, "With just <REMAINING_DAYS> days remaining, we encourage you to make the most of this final stretch!");
                }
                return Translate(TranslatableStringIds.HalfwayPoint, "Congratulations on reaching the halfway point of your Free Trial! We hope you've been enjoying your experience so far and uncovering the full potential of our powerful software.");
            }
        }

        public string StrSecondTrialWindowLine
        {
            get
            {
                // Same day bands as the first line, but without the trial check: 0 or fewer, 1 to
                // 4, and everything else.
                if (RemainingDays <= 0)
                {
                    return Translate(TranslatableStringIds.DonTMissOut, "Don't miss out on the opportunity to harness the full power of <SOFTWARE_NAME> and take your designs to new heights.");
                }
                if (RemainingDays < 5 && RemainingDays >= 1)
                {
                    return Translate(TranslatableStringIds.LastMinuteAssistance, "If you need any last-minute assistance or have any questions, our dedicated support team is available to provide guidance.");
                }
                return Translate(TranslatableStringIds.AnyQuestions, "If you have any questions or need assistance, our dedicated support team is just a click away.");
            }
        }

        public string StrForgotPassword => Translate(TranslatableStringIds.ForgotPassword, "Forgot your password?");
        public string StrAllowWelvidex => Translate(TranslatableStringIds.AllowWelvidex, "Allow WELVIDEX to collect anonymous usage data to improve the accuracy of AI-powered features");
        public string StrUsageTrackingConsentBoxTooltip => Translate(TranslatableStringIds.UsageTrackingConsentBoxTooltip, "This usage data helps us enhance the product experience. No personal data is collected or stored.");
        /// <summary>
        /// The support address is shown only for applications matched by IsIdeateApplication;
        /// others get an empty string.
        /// </summary>
        public string StrIdeateLink => IsIdeateApplication ? "support@vendor.example" : string.Empty;

        /// <summary>
        /// Initialisation order matters: licenseManager must be stored before InitLastKeyAndSerial,
        /// because the ActivationKey setter calls into it.
        /// </summary>
        public LicenseWizardData(string applicationName, string applicationVersion, string customImagePath, ILicenseWrapperManager licenseManager, 
            FloatingServerRepositoryProvider floatingServerRepositoryProvider, bool currentlyUnderTrialOrEvaluation, bool expired)
        {
            this.applicationName = applicationName;
            this.applicationVersion = applicationVersion;
            this.customImagePath = customImagePath;
            this.licenseManager = licenseManager;
            this.currentlyUnderTrialOrEvaluation = currentlyUnderTrialOrEvaluation;
            this.expired= expired;

            // GetFloatingServerRepositories is an iterator, so the provider's two getters run only
            // when the workflow enumerates the sequence, and again on each later enumeration.
            this.floatingServerWorkflow = new FloatingServerWorkflow(this, GetFloatingServerRepositories(floatingServerRepositoryProvider));

            this.userInfo = new UserInfoCs(this);

            this.trialValidationData = new TrialValidationData(this);
            
            // Without a manager the defaults of 15 trial days and 10 close-to-expiration days stay
            // in force.
            if (licenseManager != null)
            {
                trialDuration = licenseManager.GetTrialDuration();
                closeToExpirationDays = licenseManager.GetCloseToExpirationDays();
            }
            // Reading the day count last lets the RemainingDays notifications see the final
            // durations.
            InitRemainingDays();
            InitLastKeyAndSerial();
        }

        /// <summary>
        /// Yields the network server managers from the provider in a fixed order; the provider is
        /// not read until enumeration begins.
        /// </summary>
        private IEnumerable<IFloatingServerRepository> GetFloatingServerRepositories(FloatingServerRepositoryProvider floatingServerRepositoryProvider)
        {
            yield return floatingServerRepositoryProvider.GetNetworkFlexeraServersManager();
            yield return floatingServerRepositoryProvider.GetNetworkCryptlexServersManager();
        }

        /// <summary>
        /// Used to build the pack URI of the embedded banner, so the image resolves inside this
        /// assembly's resources.
        /// </summary>
        public static string AssemblyName => Assembly.GetExecutingAssembly()?.GetName()?.Name ?? string.Empty;
        /// <summary>
        /// Must be called by the window code before the image is needed, since the constructor does
        /// not load it.
        /// </summary>
        public void InitCustomImage()
        {
            bool useDefault = true;
            if (!string.IsNullOrEmpty(customImagePath))
            {
                // Any exception from a malformed URI or an unreadable file is swallowed, and the
                // default banner is used instead.
                try
                {
                    customImage = new BitmapImage(new Uri(customImagePath));
                    useDefault = false;
                }
                catch { }
            }

            if (useDefault)
            {
                // Component pack URI pointing at the banner embedded in this assembly under
                // WelvidexLicenseWizard/Images.
                customImage = new BitmapImage(new Uri("pack://application:,,,/" + AssemblyName + ";component/WelvidexLicenseWizard/Images/BannerFull.png"));
            }
        }

        /// <summary>
        /// A missing or non-integer token leaves remainingDays at 0, which counts as close to
        /// expiration when the license is not expired.
        /// </summary>
        private void InitRemainingDays()
        {
            if (licenseManager != null && int.TryParse(licenseManager.GetToken((int)TokenNames.REMAINING_DAYS), out int days))
            {
                this.RemainingDays = days;
            }
        }

        /// <summary>
        /// End point of the arc drawn for the remaining trial time; computed by
        /// CalculateCurrentLoadingPoint.
        /// </summary>
        private Point currentLoadingPoint = new Point(0, 0);

        public Point CurrentLoadingPoint
        {
            get
            {
                return this.currentLoadingPoint;
            }
            set
            {
                this.currentLoadingPoint = value;
                this.FirePropertyChanged("CurrentLoadingPoint");
            }
        }

        /// <summary>
        /// Start of the arc, slightly right of the top of the 150-unit circle;
        /// CalculateCurrentLoadingPoint may move its Y.
        /// </summary>
        private Point startLoadingPoint = new Point(75.01, 0);

        public Point StartLoadingPoint
        {
            get
            {
                return this.startLoadingPoint;
            }
            set
            {
                this.startLoadingPoint = value;
                this.FirePropertyChanged("StartLoadingPoint");
            }
        }

        /// <summary>
        /// Large-arc flag of the drawn segment; CalculateCurrentLoadingPoint clears it when half or
        /// less of the trial remains.
        /// </summary>
        private bool isLoadingCircleLargeArc = true;

        public bool IsLoadingCircleLargeArc
        {
            get { return isLoadingCircleLargeArc; }
            set
            {
                isLoadingCircleLargeArc = value;
                this.FirePropertyChanged("IsLoadingCircleLargeArc");
            }
        }
        /// <summary>
        /// Places the arc end on a circle of radius 75 centred at (75, 75), going clockwise from
        /// the top by the share of the trial left. It writes the fields directly, bypassing the
        /// property notifications, and is called just before the window that shows the arc is
        /// created.
        /// </summary>
        private void CalculateCurrentLoadingPoint()
        {
            double radius = 150;
            Point center = new Point(75, 75);

            // The circumference cancels out below: the angle is simply percent * 360 degrees.
            double circumference = Math.PI * radius;
            // Negative day counts are clamped to 0, so an ended trial draws an empty arc; a zero
            // trial length also gives 0 instead of dividing by zero.
            double remaining = Math.Max(this.remainingDays, 0);
            double percent = trialDuration == 0 ? 0 : remaining / trialDuration;
            double onCircle = circumference * percent;
            double angle = onCircle * 360 / circumference;
            // Subtracting from 90 turns the clockwise angle from the top into a standard angle
            // from the x axis: 15 of 15 days gives 360, so gamma is -270 degrees and the point is
            // (75, 0).
            double gamma = (90 - angle) * Math.PI / 180;

            double newX = center.X + Math.Cos(gamma) * radius / 2;
            // Worked case: 5 of 15 days gives 120 degrees, gamma -30 degrees, so X = 75 + 0.866 *
            // 75 = 139.95 and Y = 75 + 0.5 * 75 = 112.5.
            double newY = center.Y - Math.Sin(gamma) * radius / 2;

            // Integer division again: with 15 days the small-arc case covers 7 days or fewer.
            if (remaining <= (trialDuration / 2))
            {
                isLoadingCircleLargeArc = false;
            }
            else
            {
                // When more than half remains, both ends are moved 2 units down.
                startLoadingPoint.Y = +2;
                newY += 2;
            }
            currentLoadingPoint = new Point(newX, newY);
        }

        /// <summary>
        /// Pre-fills key and serial from the last activation, but only when the manager confirms
        /// the key as a valid deactivated key and a serial exists; otherwise both stay empty.
        /// </summary>
        private void InitLastKeyAndSerial()
        {
            string key = null, serial = null;
            if (licenseManager != null && 
                licenseManager.GetLastActivationKeyAndSerial(ref key, ref serial) &&
                licenseManager.IsValidLastDeactivatedKey(key) && !string.IsNullOrEmpty(serial))
            {
                // Goes through the setters, so the values are trimmed and the manager's key check
                // runs.
                ActivationKey = key;
                SerialNumber = serial;
            }
        }

        /// <summary>
        /// Must run after CurrentWindow is set, because every condition tests its runtime type.
        /// Windows without a given action get a null command, and the Has* properties report that
        /// to the bindings.
        /// </summary>
        public void InitCommands()
        {
            // Cancel always asks for confirmation when run from these windows.
            cancelCommand = ((CurrentWindow is LicenseTypeWindow) || (CurrentWindow is LicenseActivationWindow) ||
                (CurrentWindow is GenerateOfflineRequestWindow) || (currentWindow is EvaluationRequestWindow) || (currentWindow is RegisterServerWindow)) ? 
                new MVVMCommand(delegate (object obj) { Cancel(true); }, null) : null;

            nextCommand = ((CurrentWindow is LicenseTypeWindow) || (CurrentWindow is LicenseActivationWindow) ||
                (CurrentWindow is GenerateOfflineRequestWindow) || (currentWindow is EvaluationRequestWindow) || 
                (currentWindow is RegisterServerWindow) || (currentWindow is TrialVerificationWindow)) ? 
                new MVVMCommand(delegate (object obj) { Next(); }, null) : null;

            // On the result window a back command exists only after a failure, matching the retry
            // branch in Back.
            backCommand = ((CurrentWindow is LicenseActivationWindow) || (CurrentWindow is EvaluationRequestWindow) || 
                (CurrentWindow is RegisterServerWindow) || (currentWindow is ActivationResultWindow && !Activated) || (currentWindow is TrialVerificationWindow)) ?
                new MVVMCommand(delegate (object obj) { Back(); }, null) : null;

            finishCommand = ((CurrentWindow is ActivationResultWindow) || (CurrentWindow is TrialActivatedWindow) || (CurrentWindow is CloseToExpirationWindow)) ?
                new MVVMCommand(delegate (object obj) { Finish(); }, null) : null;

            // The offline request and response commands exist on every window, unlike the
            // navigation commands.
            generateRequestCommand = new MVVMCommand(delegate (object obj) { GenerateRequestForOfflineActivation(); }, null);
            loadResponseCommand = new MVVMCommand(delegate (object obj) { LoadResponseForOfflineActivation(); }, null);

            trialCommand = (CurrentWindow is LicenseTypeWindow) ? new MVVMCommand(delegate (object obj) { LaunchTrialForm(); }, null) : null;
            namedUserCommand = (CurrentWindow is LicenseTypeWindow) ? new MVVMCommand(delegate (object obj) { AttemptAuthentication(); }, null) : null;

            // The close-to-expiration window offers activation only while nothing was activated in
            // this session.
            activateLicenseCommand = (CurrentWindow is LicenseTypeWindow || (CurrentWindow is CloseToExpirationWindow && !Activated)) ? 
                new MVVMCommand(delegate (object obj) { LaunchLicenseActivation(); }, null) : null;

            registerServerCommand = ((CurrentWindow is LicenseTypeWindow) && !Activated) ?
                new MVVMCommand(delegate (object obj) { LaunchRegisterServer(); }, null) : null;

            contactUsNowCommand = (CurrentWindow is CloseToExpirationWindow) ? new MVVMCommand(delegate (object obj) { LaunchContactUsNow(); }, null) : null;

            resendCodeCommand = (CurrentWindow is TrialVerificationWindow) ?
                new MVVMCommand(delegate (object obj) { ResendCode(); }, null) : null;

            // Notifies each rebuilt command and its Has* flag so the view re-reads them.
            this.FirePropertiesChanged("CancelCommand", "NextCommand", "BackCommand", "FinishCommand", "HasCancelCommand", "HasNextCommand", "HasBackCommand",
                "HasFinishCommand", "GenerateRequestCommand", "LoadResponseCommand", "TrialCommand", "NamedUserCommand", "ActivateLicenseCommand", "RegisterServerCommand", "HasTrialCommand", "HasNamedUserCommand", "ResendCodeCommand");
        }

        /// <summary>
        /// All label lookups pass through the shared translator together with this wizard's manager
        /// and the fallback text.
        /// </summary>
        public string Translate(TranslatableStringIds stringId, string fallbackString = "")
        {
            return LicenseGUIManager.Translate(licenseManager, stringId, fallbackString);
        }

        /// <summary>
        /// The trial-activated test comes first because StartsWithCloseToExpirationWindow is true
        /// for every trial. Both trial windows draw the arc, so the point is computed before the
        /// window is created.
        /// </summary>
        public void Start()
        {
            if (StartsWithTrialActivatedWindow)
            {
                CalculateCurrentLoadingPoint();
                new TrialActivatedWindow(this).ShowDialog();
                return;
            }

            if (StartsWithCloseToExpirationWindow)
            {
                CalculateCurrentLoadingPoint();
                new CloseToExpirationWindow(this).ShowDialog();
                return;
            }

            new LicenseTypeWindow(this).ShowDialog();
        }
        /// <summary>
        /// With ask set, the user confirms leaving and a No answer keeps the window open; a
        /// confirmed cancel also clears the pending action and with it LastWizardData.
        /// </summary>
        private void Cancel(bool ask)
        {
            if (ask)
            {
                if (System.Windows.Forms.MessageBox.Show(StrWannaLeave, currentWindow?.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning) ==
                    System.Windows.Forms.DialogResult.No)
                {
                    return;
                }
                // Only the confirmed path clears the pending action; a call without confirmation
                // leaves it as it is.
                this.RequiredGUIActionFromFlex = RequiredGUIActionFromFlex.None;
            }
            // Activated is cleared before closing so callers that inspect the result after the
            // window closes see a cancelled wizard.
            Activated = false;
            currentWindow?.Close();
        }

        private void Next()
        {
            // if user selected a license type, launch the corresponding license activation screen
            // if user selected online or offline activation, start the respective activation
            // if custom activation, it means cancel

            this.RequiredGUIActionFromFlex = RequiredGUIActionFromFlex.None;

            // Type decides the next screen; Standalone, Unknown and any other unlisted type fall
            // through to key activation.
            if (currentWindow is LicenseTypeWindow)
            {
                switch (type)
                {
                    case LicenseType.Network:
                        LaunchRegisterServer();                       
                        break;
                    case LicenseType.Evaluation:
                        LaunchRegistrationForm();
                        break;
                    case LicenseType.Trial:
                        LaunchTrialForm();
                        break;
                    case LicenseType.NamedUser:
                        AttemptAuthentication();
                        break;
                    default:
                        LaunchLicenseActivation();
                        break;
                }
            }
            else if (currentWindow is LicenseActivationWindow)
            {

                // The warning appears only for offline activation with a parseable return date
                // from the loaded response file; if the user answers No the activation window
                // stays open.
                if (OfflineActivation &&
                    !string.IsNullOrWhiteSpace(responseExpirationDate) &&
                    DateTime.TryParse(responseExpirationDate, out DateTime expiration) &&
                    System.Windows.Forms.MessageBox.Show(StrOfflineActivationWarning + Environment.NewLine + expiration.ToString("dd-MMM-yyyy HH:mm") + Environment.NewLine + StrDoYouWishToActivate,
                        currentWindow.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning) ==
                    System.Windows.Forms.DialogResult.No)
                {
                    return;
                }

                // The form is closed before Activate, which opens the result window itself.
                currentWindow.Close();
                Activate();
            }
            else if (currentWindow is GenerateOfflineRequestWindow)
            {
                // The prompt is closed first; only the retry branch goes on to a further
                // activation attempt.
                currentWindow.Close();

                switch (badConnectionOption)
                {
                    case BadConnectionOptions.RetryConnection:
                        TryActivate();
                        break;
                    case BadConnectionOptions.GenerateOfflineRequest:
                        GenerateRequestForOfflineActivation();
                        Activated = false;
                        break;
                    case BadConnectionOptions.CustomOptions:
                    default:
                        Activated = false;
                        break;
                }
            }
            else if (currentWindow is EvaluationRequestWindow)
            {
                // Required fields are checked before the email format, and each failure returns
                // with the form still open.
                if (!userInfo.Validate())
                {
                    System.Windows.Forms.MessageBox.Show(StrPleaseFillAllRequiredFields,
                        StrRegistrationForm, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                    return;
                }

                // The email test is only the presence of an @ character.
                if (!userInfo.EMail.Contains('@'))
                {
                    System.Windows.Forms.MessageBox.Show(StrInvalidEmail,
                        StrRegistrationForm, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                    return;
                }

                // Cleared once the form has passed both checks.
                userInfo.InvalidatedAtLeastOnce = false;

                if (type == LicenseType.Trial)
                {
                    userInfo.IsTrial = true;
                    // For an address the manager marks as unreachable, no code is sent: the code
                    // check runs with verification skipped and the trial is activated directly on
                    // success.
                    if (licenseManager.IsUnreachableEmail(userInfo.EMail))
                    {
                        bool valid = ValidateTrialCode(out string error, true);
                        if (valid)
                        {
                            ActivateTrial();
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(error, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                        }
                    }
                    else
                    {
                        // A code is sent, its expiry clock starts, and the verification window
                        // opens; a failed send keeps the user on the form with an error.
                        bool success = SendEvaluationRequest();
                        if (success)
                        {
                            StartCodeExpirationTimer();
                            LaunchTrialVerificationWindow();
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(trialValidationData.StrTrialEvaluationFailed, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        }
                    }
                }
                else if (!IsTrialAllowed)
                {
                    // Only when trials are not allowed does the form send a plain evaluation
                    // request; the wizard then finishes whether or not the send succeeded.
                    userInfo.IsTrial = false;
                    if (SendEvaluationRequest())
                    {
                        System.Windows.Forms.MessageBox.Show(StrRequestHasBeenSent,
                            this.currentWindow.GetTitle(), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                        
                    }
                    Finish();
                }
            }
            else if (currentWindow is TrialVerificationWindow)
            {
                // The email-sent notice is hidden as soon as the user tries a code.
                trialValidationData.ShowVerifyEmailMessage = false;
                // An expired code is rejected before the manager is asked, and the attempt count
                // does not change.
                if (trialValidationData.IsTrialCodeExpired)
                {
                    System.Windows.Forms.MessageBox.Show(trialValidationData.StrExpiredCode, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                    return;
                }
                bool valid = ValidateTrialCode(out string errorMessage);
                if (valid)
                {
                    trialValidationData.FailedAttempts = 0;
                    ActivateTrial();
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show(errorMessage, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                    // Worked case: after four failures the fifth raises the count to 5, which
                    // starts the 5-minute lockout, clears the entered code and digits, and blocks
                    // resending.
                    trialValidationData.FailedAttempts++;
                    if (trialValidationData.FailedAttempts >= 5)
                    {
                        System.Windows.Forms.MessageBox.Show(trialValidationData.StrTooManyFailedAttempts, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                        StartCountdownForFailedAttempts();
                        trialValidationData.RemainingSeconds = 0;
                        trialValidationData.TrialVerificationCode = string.Empty;
                        trialValidationData.CanResendCode = false;
                        trialValidationData.ResetAllDigits();
                    }
                }
            }
            else if (currentWindow is RegisterServerWindow)
            {
                // Registration saves through the floating server workflow; the result window opens
                // only from its success callback.
                RegisterFloatingServer();
            }
        }

        private void Back()
        {
            // From a form, Back returns to the start window that matches the license state and
            // shows it again.
            if (currentWindow is LicenseActivationWindow || currentWindow is EvaluationRequestWindow || currentWindow is RegisterServerWindow)
            {
                currentWindow.Close();

                MoveBackToInitialWindow();

                currentWindow.ShowDialog();
            }
            else if (currentWindow is ActivationResultWindow && !Activated)
            {
                // try again
                currentWindow.Close();

                // A failed named-user sign-in returns to the start window; other failures return
                // to key activation if Activate failed, otherwise to server registration.
                if (type == LicenseType.NamedUser)
                {
                    MoveBackToInitialWindow();
                }
                else
                {
                    if (failedRegisterServer)
                    {
                        currentWindow = new RegisterServerWindow(this);
                    }
                    else
                    {
                        currentWindow = new LicenseActivationWindow(this);
                    }
                }
                // Reset so the next failure is judged afresh.
                failedRegisterServer = true;
                
                currentWindow.ShowDialog();
            }
            else if(currentWindow is TrialVerificationWindow)
            {
                // The resend countdown is stopped before leaving, so it does not keep ticking
                // while the registration form is shown.
                trialValidationData.resendCodeTimer.Stop();
                trialValidationData.ShowVerifyEmailMessage = false;
                currentWindow.Close();
                currentWindow = new EvaluationRequestWindow(this);
                currentWindow.ShowDialog();
            }
        }

        private void Finish()
        {
            // Clearing the pending action also clears LastWizardData before the window closes.
            RequiredGUIActionFromFlex = RequiredGUIActionFromFlex.None;
            currentWindow?.Close();
        }

        /// <summary>
        /// Mirrors Start, except that it never returns to the trial-activated window.
        /// </summary>
        private void MoveBackToInitialWindow()
        {
            if (StartsWithCloseToExpirationWindow)
            {
                currentWindow = new CloseToExpirationWindow(this);
            }
            else
            {
                currentWindow = new LicenseTypeWindow(this);
            }
        }

        public void TryActivate()
        {
            // If the server is unreachable during online activation, the retry/offline window is
            // shown modally; its Next retries through this method, so Activate runs only here.
            if (licenseManager != null && licenseManager.GetCryptlexServerState(true) == CryptlexServerStateCs.Unreachable && !OfflineActivation)
            {
                currentWindow = new GenerateOfflineRequestWindow(this);
                currentWindow.ShowDialog();
            }
            else
            {
                // A reachable server, or offline mode, goes straight to activation after the
                // current window is closed.
                currentWindow.Close();
                Activate();
            }
        }

        public bool Activate()
        {
            // Error fields are reset before each attempt, so the result window shows only this
            // attempt's error.
            this.activationErrorMessage = null;
            this.activationErrorId = CryptlexActivationErrorIds.LA_OK;
            // The manager reports the error id as an int through ref; it is cast back to the enum
            // only on failure.
            int activationErrorIdInt = (int)activationErrorId;
            if (type == LicenseType.NamedUser)
            {
                // Only this branch closes the current window itself: AttemptAuthentication calls
                // Activate straight from a window, while Next and TryActivate close it before
                // calling.
                Activated = licenseManager?.ActivateNamedUserLicense(ref activationErrorMessage, ref activationErrorIdInt) ?? false;
                currentWindow?.Close();
            }
            else if (OfflineActivation)
            {
                Activated = licenseManager?.ActivateLicenseOffline(responseFilePath, ref activationErrorMessage, ref activationErrorIdInt) ?? false;
            }
            else
            {
                Activated = licenseManager?.ActivateLicenseOnline(activationKey, serialNumber, ref activationErrorMessage, ref activationErrorIdInt) ?? false;
            }

            // A failed attempt clears failedRegisterServer, so Back retries with the key
            // activation window.
            if (!Activated)
            {
                failedRegisterServer = false;
                this.activationErrorId = (CryptlexActivationErrorIds)activationErrorIdInt;
            }

            this.FirePropertiesChanged("ActivationErrorMessage", "HasActivationError", "ActivationErrorId");
            // The result window opens for success and failure alike, and the error properties were
            // notified beforehand.
            currentWindow = new ActivationResultWindow(this);
            currentWindow.ShowDialog();

            // The value is read after ShowDialog returns, so it is still the value set by this
            // attempt unless the result window changed it.
            return Activated;
        }

        public void LaunchTrialForm()
        {
            // When the manager uses its Flex path for trials on an ARM processor, an error is
            // shown and the type is left unchanged.
            if (licenseManager != null && licenseManager.UsesFlexForTrials() && licenseManager.IsArmProcessor())
            {
                System.Windows.Forms.MessageBox.Show(Translate(TranslatableStringIds.ASRTrialNotSupportedOnArm,
                        "Trial activation is not supported on ARM-based machines for this application."),
                        Translate(TranslatableStringIds.LicenseWizard, "License installation center"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                return;
            }
            // The type is set before the form opens, so StrNext already reads "Continue".
            Type = LicenseType.Trial;
            LaunchRegistrationForm();
        }

        /// <summary>
        /// Shared by trial and evaluation requests; the form's Next tells them apart by Type.
        /// </summary>
        public void LaunchRegistrationForm()
        {
            currentWindow?.Close();

            currentWindow = new EvaluationRequestWindow(this);

            currentWindow.ShowDialog();
        }

        public void LaunchRegisterServer()
        {
            // The type is set first so UsingFlex and Network are correct when the window binds,
            // and the workflow is refreshed before the window opens.
            Type = LicenseType.Network;

            currentWindow?.Close();

            floatingServerWorkflow.Refresh();

            currentWindow = new RegisterServerWindow(this);

            currentWindow.ShowDialog();
        }

        private void LaunchLicenseActivation()
        {
            Type = LicenseType.Standalone;

            currentWindow?.Close();

            // currentWindow still refers to the window just closed, so this tests where the user
            // came from: the close-to-expiration window leads back to the license type choice
            // instead.
            if (currentWindow is CloseToExpirationWindow && !Activated)
                currentWindow = new LicenseTypeWindow(this);                        
            else
                currentWindow = new LicenseActivationWindow(this);

            currentWindow.ShowDialog();
        }

        /// <summary>
        /// Named-user sign-in needs no form: the manager is called right away and the result window
        /// follows.
        /// </summary>
        public void AttemptAuthentication()
        {
            Type = LicenseType.NamedUser;
            Activate();
        }

        public void LaunchTrialVerificationWindow()
        {
            // The resend countdown starts only outside a failed-attempts lockout; otherwise the
            // lockout restarts it when it ends.
            if (!trialValidationData.IsFailedAttemptsCountdownActive)
            {
                InitializeTimer();
            }
            currentWindow?.Close();

            currentWindow = new TrialVerificationWindow(this);

            currentWindow.ShowDialog();
        }

        /// <summary>
        /// Nothing happens unless the user confirms the one-time trial.
        /// </summary>
        public void ActivateTrial()
        {
            if (System.Windows.Forms.MessageBox.Show(StrProceedWithActivateTrial,
                currentWindow?.GetTitle(), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question) ==
                    System.Windows.Forms.DialogResult.Yes)
            {
                string email = userInfo?.EMail ?? string.Empty;
                string errorMessage = null;
                Activated = licenseManager?.ActivateTrial(email, ref errorMessage) ?? false;
                if (!Activated)
                {
                    string error = StrTrialActivationFailed;
                    if (!string.IsNullOrWhiteSpace(errorMessage))
                    {
                        // The manager's own message, when present, is appended on a new line below
                        // the translated heading.
                        error += Environment.NewLine + errorMessage;
                    }
                    System.Windows.Forms.MessageBox.Show(error, string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                }
                else
                {
                    // The field is written directly so the arc shows a full trial: with percent 1
                    // the point lands back at the top.
                    remainingDays = trialDuration;
                    currentWindow?.Close();
                    CalculateCurrentLoadingPoint();
                    currentWindow = new TrialActivatedWindow(this);
                    currentWindow.ShowDialog();
                }
            }
        }

        private bool SendEvaluationRequest()
        {
            // The false argument marks a first send; ResendCode passes true.
            return licenseManager?.SendTrialCode(userInfo, false) ?? false;
        }

        private bool ValidateTrialCode(out string errorMessage, bool skipVerification = false)
        {
            errorMessage = string.Empty;
            // errorMessage is preset to empty so the out value is defined when there is no
            // manager.
            return licenseManager?.ValidateTrialCode(userInfo, trialValidationData.TrialVerificationCode, skipVerification, out errorMessage) ?? false;
        }

        /// <summary>
        /// A resend restarts both the code expiry and the 30-second countdown and counts the
        /// resend; the send result is returned but not shown.
        /// </summary>
        private bool ResendCode()
        {
            StartCodeExpirationTimer();
            InitializeTimer();
            userInfo.IsTrial = true;
            trialValidationData.ResendCount++;
            return licenseManager?.SendTrialCode(userInfo, true) ?? false;
        }

        private void StartCodeExpirationTimer()
        {
            // Uses local time; IsTrialCodeExpired presumably compares against it, and the time is
            // refreshed on each send or resend.
            trialValidationData.codeExpirationTime = DateTime.Now.AddMinutes(trialValidationData.CodeExpirationMinutes);
            trialValidationData.IsCodeSent = true;
        }
        /// <summary>
        /// Locks code input for five minutes, counting down once a second on the dispatcher thread.
        /// </summary>
        private void StartCountdownForFailedAttempts()
        {
            trialValidationData.IsInputEnabled = false;
            trialValidationData.IsFailedAttemptsCountdownActive = true;
            trialValidationData.FailedAttemptsRemainingTime = TimeSpan.FromMinutes(5);

            // The remaining time is formatted as minutes and seconds, so the countdown starts as
            // "05:00" and then shows "04:59".
            trialValidationData.FailedAttemptsCountdownTime = $"{trialValidationData.StrFailedAttemptsRetry} {trialValidationData.FailedAttemptsRemainingTime:mm\\:ss}";

            trialValidationData.failedAttemtpsTimer = new DispatcherTimer()
            {
                Interval = TimeSpan.FromSeconds(1)
            };

            trialValidationData.failedAttemtpsTimer.Tick += (s, e) =>
            {
                // Each tick removes one second and refreshes the text until the time reaches zero.
                if (trialValidationData.FailedAttemptsRemainingTime.TotalSeconds > 0)
                {
                    trialValidationData.FailedAttemptsRemainingTime = trialValidationData.FailedAttemptsRemainingTime.Subtract(TimeSpan.FromSeconds(1));
                    trialValidationData.FailedAttemptsCountdownTime = $"{trialValidationData.StrFailedAttemptsRetry} {trialValidationData.FailedAttemptsRemainingTime:mm\\:ss}";
                }
                else
                {
                    // At zero the timer stops, input returns, the attempt count resets and a fresh
                    // resend countdown starts.
                    trialValidationData.failedAttemtpsTimer.Stop();
                    trialValidationData.IsInputEnabled = true;
                    trialValidationData.IsFailedAttemptsCountdownActive = false;
                    trialValidationData.FailedAttempts = 0;
                    InitializeTimer();
                }
            };
            trialValidationData.failedAttemtpsTimer.Start();
        }

        /// <summary>
        /// Sets a 30-second wait before a resend is allowed and starts a new one-second
        /// DispatcherTimer stored on the shared data.
        /// </summary>
        private void InitializeTimer()
        {
            trialValidationData.RemainingSeconds = 30;
            trialValidationData.CanResendCode = false;
            UpdateResendText();

            trialValidationData.resendCodeTimer = new DispatcherTimer();
            trialValidationData.resendCodeTimer.Interval = TimeSpan.FromSeconds(1);
            trialValidationData.resendCodeTimer.Tick += ResendCodeTimer_Tick;
            trialValidationData.resendCodeTimer.Start();
        }

        private void ResendCodeTimer_Tick(object sender, EventArgs e)
        {
            // Counting from 30, the thirtieth tick reaches 0.
            trialValidationData.RemainingSeconds--;

            if (trialValidationData.RemainingSeconds <= 0)
            {
                trialValidationData.resendCodeTimer.Stop();
                // Resending stays disabled if a failed-attempts lockout is running when the
                // countdown ends.
                trialValidationData.CanResendCode = !trialValidationData.IsFailedAttemptsCountdownActive;
                trialValidationData.NoCode = trialValidationData.StrResendTheCode;
            }
            else
            {
                UpdateResendText();
            }
        }

        private void UpdateResendText()
        {
            // The minutes part is the constant 0 formatted as "00", which fits a countdown that
            // starts at 30 seconds: 25 left shows "00:25".
            trialValidationData.NoCode = $"{trialValidationData.StrResendTheCodeIn} {0:00}:{trialValidationData.RemainingSeconds:00}";
        }

        /// <summary>
        /// Asks for a save location on the desktop for an XML request, then has the manager write a
        /// request built from the current key and serial.
        /// </summary>
        private bool GenerateRequestForOfflineActivation()
        {
            using (System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog())
            {
                saveFileDialog.Title = LicenseGUIManager.Translate(licenseManager, TranslatableStringIds.SaveRequestFile, "Save request file");
                saveFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
                saveFileDialog.Filter = "XML|*.xml";
                saveFileDialog.FilterIndex = 1;
                saveFileDialog.RestoreDirectory = true;
                saveFileDialog.CheckFileExists = false;
                saveFileDialog.CheckPathExists = true;
                saveFileDialog.AddExtension = true;

                bool success = false;
                if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    // The chosen path is published through the property before the manager writes
                    // the file there.
                    RequestFilePath = saveFileDialog.FileName;
                    string errMsg = string.Empty;
                    success = licenseManager?.GenerateRequestFileForOfflineActivation(activationKey, serialNumber, requestFilePath, ref errMsg) ?? false;
                }
                // The outcome message is shown after the dialog even when the user cancelled, in
                // which case success is still false.
                System.Windows.Forms.MessageBox.Show(success ? LicenseGUIManager.Translate(licenseManager, TranslatableStringIds.RequestFileGeneratedOk, "The request file for offline activation was generated successfully.") :
                        LicenseGUIManager.Translate(licenseManager, TranslatableStringIds.RequestFileNotGenerated, "Failed to generate request file for offline activation."));

                return success;
            }
        }

        /// <summary>
        /// Only picks the file: the ResponseFilePath setter runs the manager's check and fills the
        /// return date that Next warns about.
        /// </summary>
        private bool LoadResponseForOfflineActivation()
        {
            using (System.Windows.Forms.OpenFileDialog openFileDialog = new System.Windows.Forms.OpenFileDialog())
            {
                openFileDialog.Title = LicenseGUIManager.Translate(licenseManager, TranslatableStringIds.LoadResponseFile, "Load response file");
                openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
                openFileDialog.Filter = "XML|*.xml";
                openFileDialog.FilterIndex = 1;
                openFileDialog.RestoreDirectory = true;
                openFileDialog.CheckFileExists = false;
                openFileDialog.CheckPathExists = true;
                openFileDialog.AddExtension = true;
                openFileDialog.Multiselect = false;

                if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    ResponseFilePath = openFileDialog.FileName;
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Clears the previous error, then hands control to the workflow with a callback for the
        /// success case.
        /// </summary>
        private void RegisterFloatingServer()
        {
            activationErrorMessage = null;
            floatingServerWorkflow.Save(onSuccess);

            // Local function passed as the success callback; it marks success, notifies the error
            // properties and replaces the registration window with the result window.
            void onSuccess()
            {
                Activated = true;
                failedRegisterServer = false;
                this.FirePropertiesChanged("ActivationErrorMessage", "HasActivationError", "ActivationErrorId");
                currentWindow.Close();

                currentWindow = new ActivationResultWindow(this);
                currentWindow.ShowDialog();
            }
        }

        /// <summary>
        /// Chooses a contact page by the two-letter code of the current region, with a fallback for
        /// regions not listed.
        /// </summary>
        private void LaunchContactUsNow()
        {
            string url;

            switch (RegionInfo.CurrentRegion.TwoLetterISORegionName)
            {
                case "US": url = "https://us-partner.example/contact-us/"; break;
                case "SI": url = "https://vendor.example/sk/contact/"; break;
                case "RO": url = "https://vendor.example/ro/contact/"; break;
                case "PT": url = "https://vendor.example/pt/contact/"; break;
                case "PL": url = "https://vendor.example/pl/contact/"; break;
                case "IT": url = "https://vendor.example/it/contact/"; break;
                case "FR": url = "https://vendor.example/fr/contact/"; break;
                case "ES": url = "https://vendor.example/es/contact/"; break;
                case "CZ": url = "https://vendor.example/cz/contact/"; break;
                case "DE": url = "https://vendor.example/de/contact/"; break;
                // Canada is split by culture: only the exact culture name en-CA gets the English
                // page, and every other culture gets the French one.
                case "CA":
                    if (CultureInfo.CurrentCulture.Name == "en-CA")
                        url = "https://vendor.example/ca-en/contact/";
                    else
                        url = "https://vendor.example/ca-fr/contact/";
                    break;
                default: url = "https://vendor.example/uk/contact/"; break;
            }

            // UseShellExecute lets the operating system open the address with its default handler,
            // since a URL is not an executable file.
            Process.Start(new ProcessStartInfo(url) { UseShellExecute = true });
        }
    }
}
