/*
 * Backs the offline deactivation page for a single LicenseListItem. Generate writes a deactivation
 * request file into a chosen folder; for non-flex licenses it first asks for confirmation. For
 * flex licenses a second step uploads the response file to
 * FlexLicenseUtilityManagerCs.DeactivateOffline. Two values drive the state: savePath (non-null
 * once a request has been generated) and isUploadSuccessful. Together they decide the CanExecute
 * of all four commands and ClosingDialogResult, and each setter asks the affected commands to
 * requery. The upload rows in the layout collapse to zero height for non-flex licenses.
 */
using Welvidex.Protection.Managed;
using resourcesGui;
using resourcesGui.Navigator;
using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;
using System.Windows.Input;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// Every command is created in the constructor, so the property setters that call
    /// OnCanExecuteChanged are only valid after construction.
    /// </summary>
    public class OfflineDeactivationPageDataContext : NavigatorPageDataContext
    {
        #region FIELDS

        private LicenseListItem license;
        /// <summary>
        /// Stays null until Generate picks a folder, and returns to null if generation fails.
        /// </summary>
        private string? savePath;
        private MVVMCommand generateCommand;
        private MVVMCommand uploadCommand;
        private bool isUploadSuccessful;
        private MVVMCommand cancelCommand;
        private MVVMCommand okCommand;

        #endregion

        #region PROPERTIES

        /// <summary>
        /// Reads through the translator on every get, with the English text as fallback.
        /// </summary>
        public override string Title { get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdOfflineDeactivation, "Offline Deactivation"); } }

        /// <summary>
        /// Reports true once a request has been generated or an upload has succeeded, and false
        /// otherwise; it is never null here.
        /// </summary>
        public override bool? ClosingDialogResult { get { return IsDeactivated || isUploadSuccessful; } }

        public LicenseListItem License
        {
            get { return this.license; }
            // Raises only "License". The GridLength properties that depend on license.IsFlex are
            // not re-notified, and no command requery is triggered.
            set { this.license = value; this.FirePropertyChanged("License"); }
        }

        public bool IsDeactivated
        {
            // Derived purely from savePath, so setting SavePath also has to raise "IsDeactivated".
            get { return savePath != null; }
        }

        public string? SavePath
        {
            get { return this.savePath; }
            set
            {
                this.savePath = value;
                this.FirePropertyChanged("SavePath");
                this.FirePropertyChanged("IsDeactivated");

                // Upload is not requeried here because its CanExecute depends only on
                // isUploadSuccessful.
                generateCommand.OnCanExecuteChanged();
                cancelCommand.OnCanExecuteChanged();
                okCommand.OnCanExecuteChanged();
            }
        }

        public ICommand GenerateCommand
        {
            get { return this.generateCommand; }
        }

        public bool GenerateCommandCanExecute
        {
            // Generate can run only once: it is disabled by a stored request path or by a
            // successful upload.
            get { return !this.IsDeactivated && !this.isUploadSuccessful; }
        }

        /// <summary>
        /// Gets the <see cref="GridLength"/> of the "UploadC..." step for the "Offline deactivation" section.
        /// </summary>
        /// <returns>The value is equal to <see cref="GridLength.Auto"/> if the current license is a flex license; otherwise the value is equal to <c>0</c>.</returns>
        public GridLength OptionalUploadStepRowAutoHeight
        {
            // Auto sizes the upload step to its content for flex licenses; a height of 0 hides it
            // for any other license.
            get { return license.IsFlex ? GridLength.Auto : new GridLength(0); }
        }

        /// <summary>
        /// Gets the <see cref="GridLength"/> of the "UploadC..." step for the "Offline deactivation" section.
        /// </summary>
        /// <returns>The value is equal to <c>1*</c> if the current license is a flex license; otherwise the value is equal to <c>0</c>.</returns>
        public GridLength OptionalUploadStepRowOneStarHeight
        {
            // For flex licenses the row takes one star share of the remaining space; otherwise it
            // collapses to 0.
            get { return license.IsFlex ? new GridLength(1, GridUnitType.Star) : new GridLength(0); }
        }

        public ICommand UploadCommand
        {
            get { return this.uploadCommand; }
        }

        public bool UploadCommandCanExecute
        {
            // This does not depend on savePath, so Upload is enabled even before a request has
            // been generated.
            get { return !this.isUploadSuccessful; }
        }

        public bool IsUploadSuccessful
        {
            get
            {
                return this.isUploadSuccessful;
            }
            set
            {
                this.isUploadSuccessful = value;
                this.FirePropertyChanged("IsUploadSuccessful");

                // All four commands read isUploadSuccessful, so every one of them has to requery
                // after it changes.
                generateCommand.OnCanExecuteChanged();
                uploadCommand.OnCanExecuteChanged();
                cancelCommand.OnCanExecuteChanged();
                okCommand.OnCanExecuteChanged();
            }
        }

        /// <summary>
        /// This and the following Str* properties are bound label texts, each translated on every
        /// read with the English literal as fallback.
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

        public string StrWarning
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdWarning, "Warning"); }
        }

        public string StrError
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdError, "Error"); }
        }

        public string StrGetRequestDeactivate
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdGetRequestDeactivate, "Get Request File and Deactivate"); }
        }

        public string StrGenerateOfflineDeactivationRequest
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdGenerateOfflineDeactivationRequest, "Generate Offline Deactivation Request"); }
        }

        public string StrDownloadYourResponseFile
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdDownloadYourResponseFile, "Download Your Response File"); }
        }

        public string StrGenerate
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdGenerate, "Generate"); }
        }

        public string StrUpload
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdUpload, "Upload"); }
        }

        public string StrResult
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdResult, "Result"); }
        }

        public string StrReturnHereUpload
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdReturnHereUpload, "Return Here and Upload Response File"); }
        }

        public string StrTransferDeactivationRequestFile
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdTransferDeactivationRequestFile, "Transfer your deactivation request file to a device with internet connection and send it to"); }
        }

        public string StrOfflineDeactivationNoteAnotherMachine
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdOfflineDeactivationNoteAnotherMachine, "Note that you will not be able to activate the license on another machine after deactivation if the request file is not sent to the specified email address."); }
        }

        public string StrDeactivationFailed
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdDeactivationFailed, "Deactivation failed!"); }
        }

        public string StrPleaseBeSureXmlReceivedAsAnswer
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdPleaseBeSureXmlReceivedAsAnswer, "Please be sure that the xml file is the one received from WELVIDEX as answer to your offline license request."); }
        }

        public string StrOfflineDeactivationGenerateWarning
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdOfflineDeactivationGenerateWarning, "Generating an offline deactivation request will remove the license from this computer. Once you accept, this process is irreversible."); }
        }

        public string StrOfflineDeactivationGenerateContinue
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdOfflineDeactivationGenerateContinue, "Do you want to continue with deactivating the license?"); }
        }

        public string StrInputOfflineResponseFileDeactivate
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdInputOfflineResponseFileDeactivate, "Input the offline response file (from the previous step) in order to deactivate the product."); }
        }

        public string StrProceedWithDeactivation
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdProceedWithDeactivation, "Proceed with deactivation only after you received the email with the activation response file from"); }
        }
        
        public string StrTypicallyHappensWithinMinutes
        {
            get { return NavigatorDataContext.Translator.Translate(TranslatableStringIds.EIdTypicallyHappensWithinMinutes, "Typically, this happens within several minutes."); }
        }

        public ICommand CancelCommand
        {
            get { return this.cancelCommand; }
        }

        public bool CancelCommandCanExecute
        {
            // Cancel is available only while nothing has been done yet: no request written and no
            // successful upload.
            get { return this.savePath == null && !this.isUploadSuccessful; }
        }

        public ICommand OkCommand
        {
            get { return this.okCommand; }
        }

        public bool OkCommandCanExecute
        {
            // Ok is the exact negation of Cancel, so the page always offers exactly one of them.
            get { return !this.CancelCommandCanExecute; }
        }

        #endregion

        #region METHODS

        public OfflineDeactivationPageDataContext(NavigatorDataContext navigatorDataContext, System.Windows.Controls.UserControl parentControl, LicenseListItem license) : base(navigatorDataContext, parentControl)
        {
            this.license = license;

            this.generateCommand = new MVVMCommand(ExecuteGenerateCommand,
                                                  (parameter) => this.GenerateCommandCanExecute);

            this.uploadCommand = new MVVMCommand(ExecuteUploadCommand,
                                                  (parameter) => this.UploadCommandCanExecute);

            // Cancel and Ok both navigate back; only their enabling rules differ.
            Action<object> closeAction = (parameter) => this.NavigatorDataContext.GoBack();

            this.cancelCommand = new MVVMCommand(closeAction,
                                                 (parameter) => this.CancelCommandCanExecute);
            this.okCommand = new MVVMCommand(closeAction,
                                             (parameter) => this.OkCommandCanExecute);
        }

        /// <summary>
        /// Executes the <see cref="GenerateCommand"/>.
        /// </summary>
        /// <param name="commandParameter">Parameter to pass to the command.</param>
        private void ExecuteGenerateCommand(object commandParameter)
        {
            // Only non-flex licenses are asked for confirmation. Any answer other than Yes returns
            // before a folder is chosen.
            if (!license.IsFlex)
            {
                System.Text.StringBuilder message = new System.Text.StringBuilder(StrOfflineDeactivationGenerateWarning);
                message.Append(Environment.NewLine);
                message.Append(Environment.NewLine);
                message.Append(StrOfflineDeactivationGenerateContinue);

                var confirmation = System.Windows.MessageBox.Show(message.ToString(), StrWarning, MessageBoxButton.YesNo, MessageBoxImage.Warning);
                if (confirmation != MessageBoxResult.Yes)
                    return;
            }

            using (var folderBrowserDialog = new FolderBrowserDialog())
            {
                // A cancelled dialog or an empty selection returns with SavePath still null.
                if (folderBrowserDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK || string.IsNullOrWhiteSpace(folderBrowserDialog.SelectedPath))
                    return;

                var folderSelected = folderBrowserDialog.SelectedPath;
                // SavePath is set before generation runs, so Generate and Cancel are disabled and
                // Ok is enabled right away. It is reset below if generation fails. For example,
                // C:\Temp becomes C:\Temp\RequestFileDeactivation.xml.
                this.SavePath = folderSelected + Path.DirectorySeparatorChar + @"RequestFileDeactivation.xml";
            }

            CryptlexLicenseUtilityManagerCs cryptlexManager = NavigatorDataContext.GetService<CryptlexLicenseUtilityManagerCs>();
            FlexLicenseUtilityManagerCs flexManager = NavigatorDataContext.GetService<FlexLicenseUtilityManagerCs>();
            bool isGenerated = false;
            string error = string.Empty;

            // The manager is chosen by whichever accepts License.ActivationKey, cryptlex first.
            // Only the cryptlex call also receives License.ProductId.
            if (cryptlexManager.CheckKey(License.ActivationKey, false))
                isGenerated = cryptlexManager.GenerateRequestFileForOfflineDeactivation(License.ActivationKey, License.SerialNumber, SavePath, License.ProductId, ref error);
            else if (flexManager.CheckKey(License.ActivationKey, false))
                isGenerated = flexManager.GenerateRequestFileForOfflineDeactivation(License.ActivationKey, License.SerialNumber, SavePath, ref error);

            // isGenerated stays false when neither manager accepts the key, so that case also
            // lands here.
            if (!isGenerated)
            {
                // A message is shown only when the manager returned error text; a rejected key
                // fails without any message.
                if (!string.IsNullOrWhiteSpace(error))
                    System.Windows.MessageBox.Show(error, this.StrError, MessageBoxButton.OK, MessageBoxImage.Error);

                // Clearing SavePath re-enables Generate and Cancel and disables Ok, so the user
                // can try again.
                this.SavePath = null;
            }
        } // end of ExecuteGenerateCommand()

        /// <summary>
        /// Executes the <see cref="UploadCommand"/>.
        /// </summary>
        /// <param name="commandParameter">Parameter to pass to the command.</param>
        private void ExecuteUploadCommand(object commandParameter)
        {
            // Command is useless for cryptlex licenses

            if (!license.IsFlex)
                return;

            // Filled from the dialog and passed to DeactivateOffline.
            string path = string.Empty;

            using (var openFileDialog = new OpenFileDialog())
            {
                openFileDialog.DefaultExt = ".xml";
                openFileDialog.Filter = "(.xml)|*.xml";
                DialogResult dialogResult = openFileDialog.ShowDialog();
                path = openFileDialog.FileName;
                // A cancelled dialog or an empty file name leaves IsUploadSuccessful unchanged.
                if (dialogResult != DialogResult.OK || string.IsNullOrWhiteSpace(path))
                    return;
            }

            var flexManager = NavigatorDataContext.GetService<FlexLicenseUtilityManagerCs>();           
            string errorMessage = null;
            // Assigning through the property makes all four commands requery. A successful upload
            // disables Generate, Upload and Cancel and enables Ok.
            this.IsUploadSuccessful = flexManager.DeactivateOffline(path, ref errorMessage);

            if (!this.IsUploadSuccessful)
            {
                // Removes only leading and trailing newlines so the failure dialog's layout stays
                // fixed.
                errorMessage = errorMessage.Trim('\n');
                // Shows the failure text, the error, a blank line, and a hint about which XML file
                // is expected. IsUploadSuccessful stays false, so the user can retry Upload.
                System.Windows.MessageBox.Show(String.Concat(StrDeactivationFailed, Environment.NewLine, errorMessage, Environment.NewLine, Environment.NewLine, StrPleaseBeSureXmlReceivedAsAnswer), this.StrResult, MessageBoxButton.OK, MessageBoxImage.Error);
            }
        } // end of ExecuteUploadCommand()

        #endregion
    }
}
