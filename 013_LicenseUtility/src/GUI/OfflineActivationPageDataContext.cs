/*
 * Backs the offline activation page: it holds a serial number and activation key, exposes
 * translated label texts for binding, and offers commands to write an activation request file and
 * to upload a response file. The serial and key come either from the constructor arguments or from
 * KeyAndSerialInitialization.InitLastKeyAndSerial. Generate writes the request file through
 * whichever of CryptlexLicenseUtilityManagerCs or FlexLicenseUtilityManagerCs accepts the key.
 * Upload chooses the manager with ValidateOfflineResponse, may ask the user to confirm an expiry
 * warning, and then activates. The first successful upload disables Cancel and enables Ok for the
 * rest of the page's life.
 */
using Welvidex.Protection.Managed;
using resourcesGui;
using resourcesGui.Navigator;
using System;
using System.ComponentModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Input;
using LicenseUtility.Utils;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// Data Context for OfflineActivationPageControl
    /// </summary>
    public class OfflineActivationPageDataContext : NavigatorPageDataContext
    {
        #region FIELDS

        /// <summary>
        /// Backing field for the <see cref="OfflineActivationPageDataContext.SerialNumber"/> property.
        /// </summary>
        private string serialNumber;

        /// <summary>
        /// Backing field for the <see cref="OfflineActivationPageDataContext.ActivationKey"/> property.
        /// </summary>
        private string activationKey;

        /// <summary>
        /// Backing field for <see cref="OfflineActivationPageDataContext.GenerateCommand"/>.
        /// </summary>
        private MVVMCommand generateCommand;

        /// <summary>
        /// Backing field for the <see cref="OfflineActivationPageDataContext.IsLastUploadSuccessful"/> property.
        /// </summary>
        private bool isLastUploadSuccessful;

        /// <summary>
        /// Indicates whether any upload has already been successful.
        /// </summary>
        private bool anyActivationSucceeded;

        /// <summary>
        /// Backing field for <see cref="OfflineActivationPageDataContext.CancelCommand"/>.
        /// </summary>
        private MVVMCommand cancelCommand;

        /// <summary>
        /// Backing field for <see cref="OfflineActivationPageDataContext.OkCommand"/>.
        /// </summary>
        private MVVMCommand okCommand;

        #endregion FIELDS

        #region PROPERTIES

        /// <summary>
        /// Reads through the translator on every get, with the English text as fallback;
        /// StrActivateOffline uses the same string id.
        /// </summary>
        public override string Title { get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdOfflineActivation, "Offline Activation"); } }

        /// <summary>
        /// Gets or sets value of the serial number in SerialNumberControl.
        /// </summary>
        public string SerialNumber
        {
            get { return this.serialNumber; }
            set
            {
                // The setter expects a non-null value. Trimming means a whitespace-only entry such
                // as "   " is stored as "", which GenerateCommandCanExecute treats as missing.
                this.serialNumber = value.Trim();
                this.FirePropertyChanged("SerialNumber");
                // Makes the Generate button query its CanExecute again. generateCommand is only
                // assigned in InitCommands, so this setter throws if it runs before the
                // constructor finishes.
                this.generateCommand.OnCanExecuteChanged();
            }
        }

        /// <summary>
        /// Gets or sets value of the activation key in TextBox.
        /// </summary>
        public string ActivationKey
        {
            get { return this.activationKey; }
            set
            {
                // Same trimming rule as SerialNumber: surrounding spaces from a pasted key are
                // removed before the key reaches CheckKey or the request file.
                this.activationKey = value.Trim();
                this.FirePropertyChanged("ActivationKey");
                // Re-evaluates Generate, which needs both the key and the serial to be non-empty.
                this.generateCommand.OnCanExecuteChanged();
            }
        }

        /// <summary>
        /// Gets or sets a value that determines whether the last upload was successful.
        /// </summary>
        public bool IsLastUploadSuccessful
        {
            get
            {
                return this.isLastUploadSuccessful;
            }
            set
            {
                // Holds the result of the most recent upload only; a later failed upload sets this
                // back to false.
                this.isLastUploadSuccessful = value;
                this.FirePropertyChanged("IsLastUploadSuccessful");
                // anyActivationSucceeded latches: it only ever moves from false to true. For
                // example, with success followed by failure, IsLastUploadSuccessful ends up false
                // but Cancel stays disabled and Ok stays enabled.
                if (value && !anyActivationSucceeded)
                {
                    anyActivationSucceeded = true;
                    // Both buttons must requery because their CanExecute values derive from
                    // anyActivationSucceeded, which has just changed.
                    cancelCommand.OnCanExecuteChanged();
                    okCommand.OnCanExecuteChanged();
                }
            }
        }

        /// <summary>
        /// This and the following Str* properties are bound label texts. Each one is translated on
        /// every read, and the English literal is used as the fallback.
        /// </summary>
        public string StrActivationKey
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdActivationKey, "Activation Key"); }
        }

        public string StrSaveLocation
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdSaveLocation, "Save Location"); }
        }

        public string StrSerialNumber
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdSerialNumber, "Serial Number"); }
        }

        public string StrGenerate
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdGenerate, "Generate"); }
        }

        public string StrUpload
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdUpload, "Upload"); }
        }

        public string StrActivateOffline
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdOfflineActivation, "Offline Activation"); }
        }

        public string StrActivationFailed
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdActivationFailed, "Activation failed!"); }
        }

        public string StrPleaseBeSureXmlReceivedAsAnswer
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdPleaseBeSureXmlReceivedAsAnswer, "Please be sure that the xml file is the one received from WELVIDEX as answer to your offline license request."); }
        }

        public string StrResult
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdResult, "Result"); }
        }

        public string StrGenerateOfflineActivationRequest
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdGenerateOfflineActivationRequest, "Generate Offline Activation Request"); }
        }

        public string StrEnterLicenseKeyBelow
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdEnterLicenseKeyBelow, "Enter your license key below, then save the activation request file somewhere convenient."); }
        }

        public string StrDownloadYourResponseFile
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdDownloadYourResponseFile, "Download Your Response File"); }
        }

        public string StrTransferActivationRequestFile
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdTransferActivationRequestFile, "Transfer your activation request file to a device with internet connection and send it to"); }
        }

        public string StrProceedWithActivation
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdProceedWithActivation, "Proceed with activation only after you received the email with the activation response file from"); }
        }

        public string StrTypicallyHappensWithinMinutes
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdTypicallyHappensWithinMinutes, "Typically, this happens within several minutes."); }
        }

        public string StrReturnHereUpload
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdReturnHereUpload, "Return Here and Upload Response File"); }
        }

        public string StrInputOfflineResponseFileActivate
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdInputOfflineResponseFileActivate, "Input the offline response file (from the previous step) in order to activate the product."); }
        }

        public string StrOfflineActivationWarning
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdOfflineActivationWarning, "Should you choose to activate this license offline, you won't be able to return it until this date:"); }
        }

        public string StrDoYouWishToActivate
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdDoYouWishToActivate, "Do you wish to activate?"); }
        }

        /// <summary>
        /// Gets the command executed by the generate button.
        /// </summary>
        public ICommand GenerateCommand
        {
            get { return this.generateCommand; }
        }

        /// <summary>
        /// Gets a value indicating whether the GenerateCommand can be executed.
        /// </summary>
        public Boolean GenerateCommandCanExecute
        {
            // Generate is enabled only when both trimmed values are non-empty.
            get { return !(string.IsNullOrEmpty(this.serialNumber) || string.IsNullOrEmpty(this.activationKey)); }
        }

        /// <summary>
        /// Gets the command executed by the upload button.
        /// </summary>
        public ICommand UploadCommand
        {
            get
            {
                // A new MVVMCommand is built on every read of this property and is given only an
                // execute action, unlike the stored commands created in InitCommands.
                return new MVVMCommand((parameter) =>
                {
                    using (var openFileDialog = new OpenFileDialog())
                    {
                        openFileDialog.DefaultExt = ".xml";
                        // The filter shows only *.xml files in the dialog.
                        openFileDialog.Filter = "(.xml)|*.xml";
                        DialogResult dialogResult = openFileDialog.ShowDialog();
                        string path = openFileDialog.FileName;
                        // A cancelled dialog or an empty file name leaves every state unchanged,
                        // including IsLastUploadSuccessful.
                        if (dialogResult != DialogResult.OK || string.IsNullOrWhiteSpace(path))
                            return;

                        // Both managers are resolved through the navigator's service lookup on
                        // each upload.
                        CryptlexLicenseUtilityManagerCs cryptlexManager = NavigatorDataContext.GetService<CryptlexLicenseUtilityManagerCs>();
                        FlexLicenseUtilityManagerCs flexManager = NavigatorDataContext.GetService<FlexLicenseUtilityManagerCs>();
                        string expiryDateOutLimit = null;

                        // The response file decides the manager. If
                        // CryptlexLicenseUtilityManagerCs validates it, that manager is used and
                        // expiryDateOutLimit may be filled through ref; otherwise the flex manager
                        // is used.
                        LicenseUtilityManagerCs? licenseUtilityManager = cryptlexManager.ValidateOfflineResponse(path, ref expiryDateOutLimit) ? cryptlexManager : flexManager;

                        // The warning appears only for the cryptlex path with a non-blank expiry
                        // that DateTime.TryParse accepts under the current culture. An unparseable
                        // value skips the prompt and activation goes ahead.
                        if (licenseUtilityManager is CryptlexLicenseUtilityManagerCs &&
                            !string.IsNullOrWhiteSpace(expiryDateOutLimit) &&
                            DateTime.TryParse(expiryDateOutLimit, out DateTime expiryUtc))
                        {
                            // The text is the warning, the expiry formatted as two-digit day,
                            // abbreviated month, four-digit year and 24-hour time, then the
                            // question. Answering No returns before any activation is attempted.
                            if (System.Windows.Forms.MessageBox.Show(string.Concat(StrOfflineActivationWarning, Environment.NewLine, expiryUtc.ToString("dd-MMM-yyyy HH:mm"), Environment.NewLine, StrDoYouWishToActivate),
                                                                     this.StrDoYouWishToActivate,
                                                                     MessageBoxButtons.YesNo,
                                                                     System.Windows.Forms.MessageBoxIcon.Warning) == System.Windows.Forms.DialogResult.No)
                                return;
                        }

                        string errorMessage = null;
                        // The null-conditional call and "?? false" turn a null manager into a
                        // failed upload. Assigning through the property, rather than the field,
                        // also runs the success latch.
                        IsLastUploadSuccessful = licenseUtilityManager?.ActivateOffline(path, ref errorMessage) ?? false;

                        if (!IsLastUploadSuccessful)
                        {
                            // Trim('\n') removes only leading and trailing newlines so the dialog
                            // layout stays fixed. A null message stays null, and String.Concat
                            // renders it as empty.
                            errorMessage = errorMessage?.Trim('\n');
                            // Shows the failure text, the manager's error, a blank line, and a
                            // hint about which XML file is expected.
                            System.Windows.MessageBox.Show(String.Concat(StrActivationFailed, Environment.NewLine, errorMessage, Environment.NewLine, Environment.NewLine, StrPleaseBeSureXmlReceivedAsAnswer), this.StrResult, MessageBoxButton.OK, MessageBoxImage.Error);
                        }
                    }
                });
            }
        }

        /// <summary>
        /// Gets the command executed by the cancel button.
        /// </summary>
        public ICommand CancelCommand
        {
            get { return this.cancelCommand; }
        }

        /// <summary>
        /// Gets a value indicating whether the CancelCommand can be executed.
        /// </summary>
        public Boolean CancelCommandCanExecute
        {
            // Cancel is available only until the first successful upload.
            get { return !this.anyActivationSucceeded; }
        }

        /// <summary>
        /// Gets the command executed by the ok button.
        /// </summary>
        public ICommand OkCommand
        {
            get { return this.okCommand; }
        }

        /// <summary>
        /// Gets a value indicating whether the OkCommand can be executed.
        /// </summary>
        public Boolean OkCommandCanExecute
        {
            // Defined as the exact negation of CancelCommandCanExecute, so exactly one of Cancel
            // and Ok is enabled at any time.
            get { return !CancelCommandCanExecute; }
        }

        #endregion PROPERTIES

        #region METHODS

        /// <summary>
        /// Constructor for OfflineActivationPageDataContext.
        /// </summary>
        /// <param name="navigatorDataContext">Data context of window navigator</param>
        /// <param name="key">License key to refresh</param>
        /// <param name="serial">Serial to refresh</param>
        /// <param name="parentControl">The parent user control</param>
        public OfflineActivationPageDataContext(NavigatorDataContext navigatorDataContext, string key, string serial, OfflineActivationPageControl parentControl) : base(navigatorDataContext, parentControl)
        {
            // If need to refresh offline activation data...
            if (!string.IsNullOrWhiteSpace(key) && !string.IsNullOrWhiteSpace(serial))
            {
                // Both arguments must be non-blank to be used. They are assigned to the fields
                // directly, so they skip the property setters' Trim and change notifications.
                this.activationKey = key;
                this.serialNumber = serial;
            }
            else
            {
                // If either argument is blank, both values are replaced from all registered
                // LicenseUtilityManagerCs services through the out parameters.
                KeyAndSerialInitialization.InitLastKeyAndSerial(this.NavigatorDataContext.GetServices<Welvidex.Protection.Managed.LicenseUtilityManagerCs>(), out this.activationKey, out this.serialNumber);
            }

            // Runs after the fields are filled because the property setters call generateCommand,
            // which does not exist until this point.
            this.InitCommands();
        }

        #endregion METHODS

        /// <summary>
        /// Initializes the commands.
        /// </summary>
        private void InitCommands()
        {
            // CanExecute is evaluated lazily from GenerateCommandCanExecute, so it reflects the
            // fields each time the command is queried.
            this.generateCommand = new MVVMCommand(this.ExecuteGenerateCommand,
                                                   (parameter) => this.GenerateCommandCanExecute);

            // Cancel and Ok share this navigation-back action; they differ only in when they are
            // enabled.
            Action<object> closeWindowAction = (parameter) => this.NavigatorDataContext.GoBack();
            this.cancelCommand = new MVVMCommand(closeWindowAction,
                                                 (parameter) => this.CancelCommandCanExecute);
            this.okCommand = new MVVMCommand(closeWindowAction,
                                             (parameter) => this.OkCommandCanExecute);
        }

        /// <summary>
        /// Executes the GenerateCommand.
        /// </summary>
        /// <param name="parameter">Ignored parameter</param>
        private void ExecuteGenerateCommand(object parameter)
        {
            using var folderBrowserDialog = new FolderBrowserDialog();
            // A cancelled dialog or an empty selection writes nothing.
            if (folderBrowserDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK || string.IsNullOrWhiteSpace(folderBrowserDialog.SelectedPath))
                return;

            var folderSelected = folderBrowserDialog.SelectedPath;
            // The file name is fixed. For example, selecting folder C:\Temp gives
            // C:\Temp\RequestFileActivation.xml.
            var filePath = folderSelected + Path.DirectorySeparatorChar + @"RequestFileActivation.xml";

            CryptlexLicenseUtilityManagerCs cryptlexManager= NavigatorDataContext.GetService<CryptlexLicenseUtilityManagerCs>();
            FlexLicenseUtilityManagerCs flexManager = NavigatorDataContext.GetService<FlexLicenseUtilityManagerCs>();
            string unactivated = string.Empty;

            // The cryptlex manager is tried first, then the flex one. If neither accepts the key,
            // no file is written and no message is shown.
            if (cryptlexManager.CheckKey(this.ActivationKey, false))
                cryptlexManager.GenerateRequestFileForOfflineActivation(this.ActivationKey, this.SerialNumber, filePath);
            else if (flexManager.CheckKey(this.ActivationKey, false))
                flexManager.GenerateRequestFileForOfflineActivation(this.ActivationKey, this.SerialNumber, filePath, ref unactivated);
        }
    } // end of public class OfflineActivationPageDataContext
}
