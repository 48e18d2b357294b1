/*
 * Backs the online activation page by holding the serial number and activation key, exposing
 * translated labels, and driving the Activate and Cancel commands. Editing either field
 * re-evaluates whether activation may run, which needs a key plus either a serial or a key that
 * the Qlm or Welroza manager accepts. Activate hands the key to the first registered license
 * manager whose strict check accepts it. It then shows success and navigates back, offers offline
 * activation when a Cryptlex attempt fails with a server failure state, or reports the error. The
 * key-type enum records which manager family handled the key, so the failure branch can pick its
 * message.
 */
using System.Windows;
using System.Windows.Input;
using Welvidex.Protection.Managed;
using LicenseUtility.Utils;
using resourcesGui;
using resourcesGui.WelvidexLicenseWizard;
using resourcesGui.Navigator;
using CryptlexServerStateCs = Welvidex.Protection.Managed.CryptlexServerStateCs;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// CrazyKey serves in Activate as the default meaning that no recognised manager family handled
    /// the key.
    /// </summary>
    public enum ActivationKeyType
    {
        CrazyKey,
        CryptlexKey,
        FlexKey,
        QlmKey,
        WelrozaKey
    }

    public enum LicenseListType
    {
        Standard,
        NamedUser,
        CloudFloating
    }

    public class OnlineActivationPageDataContext : NavigatorPageDataContext
    {
        // ########################################################
        // Attributes
        // ########################################################

        private string serialNumber;
        private string activationKey;

        /// <summary>
        /// Kept as one instance, unlike CancelCommand, so the SerialNumber and ActivationKey
        /// setters can raise CanExecuteChanged on the same object the view is bound to.
        /// </summary>
        private readonly MVVMCommand activateCommand;

        // ########################################################
        // Interface
        // ########################################################

        // =========================
        // About 'NavigatorDataContext'
        // =========================
        public override string Title => NavigatorDataContext.Translator.Translate(TranslatableStringIds.OnlineActivationHeader, "Online Activation");
        public override bool IsFullBanner => true;

        // =========================
        // About 'Serial number'
        // =========================
        public string SerialNumber
        {
            get => serialNumber;
            // Stores the trimmed text, so a serial made only of spaces becomes empty and counts as
            // missing in ActivateCommandCanExecute; the command is then told to re-query whether
            // it can run.
            set { serialNumber = value.Trim(); FirePropertyChanged(nameof(SerialNumber)); activateCommand.OnCanExecuteChanged(); }
        }

        // =========================
        // About 'Activation key'
        // =========================
        public string ActivationKey
        {
            get => activationKey;
            // Follows the same pattern as SerialNumber: the key is trimmed before storing, then
            // change notification and a CanExecute re-query follow, since the key drives both the
            // emptiness test and the manager checks.
            set { activationKey = value.Trim(); FirePropertyChanged(nameof(ActivationKey)); activateCommand.OnCanExecuteChanged(); }
        }

        // =========================
        // About 'Strings'
        // =========================
        public string StrActivationKey => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivationKey, "Activation Key");
        public string StrSerialNumber => NavigatorDataContext.Translator.Translate(TranslatableStringIds.SerialNumber, "Serial Number");
        public string StrActivationDone => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivationDone, "Activation done!");
        public string StrActivationFailed => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivationFailed, "Activation failed!");
        public string StrResult => NavigatorDataContext.Translator.Translate(TranslatableStringIds.Result, "Result");
        public string StrNetworkError => NavigatorDataContext.Translator.Translate(TranslatableStringIds.NoNetworkConnectionMessage, "Failed to connect to the server due to network error.");
        public string StrWannaTryOffline => NavigatorDataContext.Translator.Translate(TranslatableStringIds.DoYouWantToActivateOfflineMessage, "Do you want to activate offline?");

        // =========================
        // About 'ICommand'
        // =========================
        public ICommand ActivateCommand => activateCommand;

        /// <summary>
        /// Each read builds a new command, which only navigates back and leaves the key and serial
        /// untouched.
        /// </summary>
        public ICommand CancelCommand => new MVVMCommand(parameter => { NavigatorDataContext.GoBack(); });

        /// <summary>
        /// An empty serial is allowed only when a Qlm or Welroza manager accepts the key in its
        /// non-strict check. A missing service counts as a rejection.
        /// </summary>
        public bool ActivateCommandCanExecute => !string.IsNullOrEmpty(activationKey)
            && ( !string.IsNullOrEmpty(serialNumber)
                 || ( ( NavigatorDataContext.GetService<QlmLicenseUtilityManagerCs>()?.CheckKey(activationKey, false) ?? false )
                      || ( NavigatorDataContext.GetService<WelrozaLicenseUtilityManagerCs>()?.CheckKey(activationKey, false) ?? false )
                    )
               );

        public OnlineActivationPageDataContext(NavigatorDataContext navigatorDataContext, System.Windows.Controls.UserControl parentControl)
          : base(navigatorDataContext, parentControl)
        {
            // Fills the fields through out parameters, which bypasses the setters, so no trimming
            // or change notification happens here; this also runs before activateCommand exists,
            // which the setters would need.
            KeyAndSerialInitialization.InitLastKeyAndSerial( NavigatorDataContext.GetServices<LicenseUtilityManagerCs>(), out activationKey, out serialNumber );

            // CanExecute re-reads ActivateCommandCanExecute on every query, so it reflects the
            // current fields and the currently registered services.
            activateCommand = new MVVMCommand(Activate,
                                              parameter => ActivateCommandCanExecute);
        }

        void Activate( object parameter )
        {
            // Guards against Execute being called without a prior CanExecute check, for example
            // from code.
            if( !ActivateCommandCanExecute )
                return;

            string errorMessage = null;
            bool activated = false;
            // Stays CrazyKey when no manager passes the strict check, or when the accepting
            // manager is none of the four types tested below.
            ActivationKeyType keyType = ActivationKeyType.CrazyKey;

            // Only the first manager whose strict check accepts the key is used, because every
            // path after that check ends with break, so later managers are never tried.
            foreach( LicenseUtilityManagerCs licenseUtilityManager in NavigatorDataContext.GetServices<LicenseUtilityManagerCs>() )
            {
                if( !licenseUtilityManager.CheckKey( activationKey, true ) ) continue;

                // errorMessage is passed by ref so the manager can set the text shown in the
                // failure dialog; it stays null when no manager accepted the key.
                activated = licenseUtilityManager.ActivateOnline( ActivationKey, SerialNumber, ref errorMessage );

                if      (licenseUtilityManager is CryptlexLicenseUtilityManagerCs)   { keyType = ActivationKeyType.CryptlexKey;   break; }
                else if (licenseUtilityManager is FlexLicenseUtilityManagerCs)      { keyType = ActivationKeyType.FlexKey;      break; }
                else if (licenseUtilityManager is QlmLicenseUtilityManagerCs)       { keyType = ActivationKeyType.QlmKey;       break; }
                else if (licenseUtilityManager is WelrozaLicenseUtilityManagerCs) { keyType = ActivationKeyType.WelrozaKey; break; }

                // For other types of key, we don't need to finish updating the variable
                break;
            }

            if( activated )
            {
                MessageBox.Show(StrActivationDone,
                                StrResult,
                                MessageBoxButton.OK,
                                MessageBoxImage.Information);

                NavigatorDataContext.GoBack();
            }
            else if (keyType == ActivationKeyType.CryptlexKey && CryptlexLicenseUtilityManagerCs.GetCryptlexServerState(true) == CryptlexServerStateCs.CryFailure)
            {
                if (MessageBox.Show(StrNetworkError + System.Environment.NewLine + StrWannaTryOffline,
                                    StrActivationFailed,
                                    MessageBoxButton.OKCancel,
                                    MessageBoxImage.Error) == MessageBoxResult.OK)
                {
                    // Leaves this page first, then opens the offline page from the home page's
                    // navigator, prefilled with the same key and serial.
                    NavigatorDataContext.GoBack();

                    (HomePageControl.Current?.DataContext as HomePageDataContext)?.NavigatorDataContext?.ShowChildNavigator(new OfflineActivationPageGenerator(activationKey, serialNumber), out _);
                }
            }
            else
            {
                // With no recognised key family, errorMessage may still be null, so a translated
                // invalid-key text replaces it before the dialog is shown.
                if( keyType == ActivationKeyType.CrazyKey )
                    errorMessage = NavigatorDataContext.Translator.Translate(TranslatableStringIds.InvalidLicenseKeyMessage, "Invalid license key");

                MessageBox.Show(errorMessage,
                                StrActivationFailed,
                                MessageBoxButton.OK,
                                MessageBoxImage.Error);
            }
        }
    }
}
