/*
 * Coordinates saving floating-server settings across several license systems, with one
 * FloatingServerManager per repository. The constructor builds the managers through the factory,
 * preselects the manager with the most servers and records whether any enabled manager started
 * with servers. Save validates the rows and rejects duplicates within any single list. Apply then
 * registers every row, first with a test checkout and, if that fails and the user agrees, again
 * without one. Results are written back to each row's ConnectionError, message boxes report the
 * outcome, and the close callback runs only when the save is accepted.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;

namespace resourcesGui.Network
{
    public class FloatingServerWorkflow : DataContextBase
    {
        private List<FloatingServerManager> floatingServerManagers = new List<FloatingServerManager>();
        public IReadOnlyCollection<FloatingServerManager> FloatingServerManagers { get { return floatingServerManagers; } }

        public FloatingServerManager SelectedFloatingServerManager { get { return selectedFloatingServerManager; } set { selectedFloatingServerManager = value; FirePropertyChanged(nameof(SelectedFloatingServerManager)); } }

        public string StrServer { get { return translator.Translate(TranslatableStringIds.Server, "Server"); } }
        public string StrPort { get { return translator.Translate(TranslatableStringIds.Port, "Port"); } }
        public string StrConnectionFailed { get { return translator.Translate(TranslatableStringIds.ServerConnectionFailed, "Connection failed!"); } }

        public string StrLicenseServerUpdatedSuccessfully { get { return translator.Translate(TranslatableStringIds.LicenseServerUpdatedSuccessfully, "License server has been updated successfully!"); } }
        public string StrCheckValidationInfoTooltips { get { return translator.Translate(TranslatableStringIds.CheckValidationInfoTooltips, "There are validation errors, please check the info tooltips in the server lists!");} }
        public string StrDuplicateServers { get { return translator.Translate(TranslatableStringIds.DuplicateServers, "There are duplicate servers in the lists!");} }

        public string StrCheckExclamationMarks { get { return translator.Translate(TranslatableStringIds.CheckExclamationMarks, "Please check the tooltips of the exclamation marks in the server list for issues such as connection problems or invalid/expired licenses.");} }
        public string StrWantForceSave { get { return translator.Translate(TranslatableStringIds.WantForceSave, "Do you want to force save?");} }

        public string StrCryptlexServersMayDisappear { get { return translator.Translate(TranslatableStringIds.CryptlexServersMayDisappear, "Servers with errors may not function correctly or may even disappear from the list.");} }
        public string StrServersSaveIncomplete { get { return translator.Translate(TranslatableStringIds.ServersSaveIncomplete, "The servers have been saved, but the save may be incomplete due to errors.");} }
        public string StrResult { get { return translator.Translate(TranslatableStringIds.Result, "Result"); } }

        public FloatingServerWorkflow(ITranslator translator, IEnumerable<IFloatingServerRepository> floatingServerRepositories)
        {
            this.translator = translator;

            foreach(var flsRepository in floatingServerRepositories)
            {
                floatingServerManagers.Add(FloatingServerManagerFactory.Create(flsRepository, translator));
            }

            // Needs at least one repository, because Max throws on an empty sequence.
            selectedFloatingServerManager = GetDefaultSelectedLicenseSystem();
            // Kept so that emptying every list still reaches the repositories instead of being
            // skipped as nothing to do.
            initiallyHadServers = floatingServerManagers.Any(m => m.IsEnabled && m.Servers.Count > 0);
        }

        private FloatingServerManager GetDefaultSelectedLicenseSystem()
        {
            var maxServerCount = floatingServerManagers.Max(x => x.Servers.Count);
            var priorityList = GetPrioritizedLicenseSystems();

            // Among managers tied for the most servers, prioritized systems come first by list
            // position and the others follow by enum value. Example: with Cryptlex as the only
            // prioritized entry, Cryptlex gets key 0 and any other system gets 1 plus its enum
            // value; the lowest key wins.
            return floatingServerManagers
                .Where(x => x.Servers.Count == maxServerCount)
                .OrderBy(x => priorityList.IndexOf(x.LicenseSystem) is var index && index != -1 ? index : priorityList.Count() + (int)x.LicenseSystem)
                .FirstOrDefault();
        }

        private List<LicenseSystem> GetPrioritizedLicenseSystems()
        {
            // Earlier entries win ties in the default selection.
            return new List<LicenseSystem>() { LicenseSystem.Cryptlex };
        }

        public void Save(Action onCloseAction)
        {
            // Check validity of servers
            if (floatingServerManagers.Any(x => !x.IsValid()))
            {
                MessageBox.Show(StrCheckValidationInfoTooltips, StrResult, MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            // Check duplicates
            if (floatingServerManagers.Any(x => x.IsAnyDuplicate()))
            {
                MessageBox.Show(StrDuplicateServers, StrResult, MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }

            // Attempt to apply changes.
            if (Apply())
            {
                // Not called when Apply returns false, so the window stays open for editing.
                onCloseAction.Invoke();
            }
        }

        private bool Apply()
        {
            // Counts only enabled managers, matching what Apply(bool) touches.
            var hadAnything = floatingServerManagers.Any(m => m.IsEnabled && m.Servers.Count > 0);
            if (!initiallyHadServers && !hadAnything)
            {
                // Nothing to do.
                return true;
            }

            // The first pass registers with a test checkout; a failure leaves its message on the
            // row's ConnectionError.
            if (!Apply(true, out List<string> errorMessages))
            {
                // Validation error(s). Check whether to force save anyway.
                var shouldForceSave = MessageBox.Show(GetInitialFailureMessage(errorMessages), StrResult, MessageBoxButton.YesNo, MessageBoxImage.Warning) == MessageBoxResult.Yes;
                if (!shouldForceSave)
                {
                    // Cancel
                    return false;
                }

                // Save anyway.
                if (!Apply(false, out _))
                {
                    // Something funny with it. Didn't succeed.
                    var action = MessageBox.Show(StrServersSaveIncomplete, StrResult, MessageBoxButton.OKCancel, MessageBoxImage.Information);
                    // OK still counts as saved and lets the caller close; only Cancel keeps it
                    // open. The success message is not shown on this path.
                    return !(action == MessageBoxResult.Cancel);
                }
            }

            // Reached when either the first pass or the forced pass succeeds.
            MessageBox.Show(StrLicenseServerUpdatedSuccessfully, StrResult, MessageBoxButton.OK, MessageBoxImage.Information);
            return true;
        }

        private string GetInitialFailureMessage(List<string> errorMessages)
        {
            // Builds the prompt from the incomplete-save note and the pointer to the row tooltips,
            // then each collected error, then the force-save question, with blank lines between
            // the parts.
            var sb = new StringBuilder();
            sb.AppendLine(StrServersSaveIncomplete);
            sb.AppendLine();
            sb.AppendLine(StrCheckExclamationMarks);
            foreach (var errorMessage in errorMessages)
            {
                sb.AppendLine();
                sb.AppendLine(errorMessage);
            }
            sb.AppendLine();
            sb.AppendLine(StrWantForceSave);
            return sb.ToString();
        }

        internal bool Apply(bool testCheckout, out List<string> errorMessages)
        {
            // Only the Cryptlex warning is added here, at most once per call; errors for
            // individual servers go to each row instead.
            errorMessages = new List<string>();

            var hadErrors = false;
            var addedCryptlexWarningMessage = false;
            foreach (var floatingServerManager in floatingServerManagers)
            {
                if (!floatingServerManager.IsEnabled)
                {
                    continue;
                }

                // Called once for each enabled repository before its rows are registered, even
                // when its list is empty.
                floatingServerManager.FloatingServerRepository.UnregisterFloatingServer(string.Empty, string.Empty);

                foreach (var floatingServer in floatingServerManager.Servers)
                {
                    // Rows without a port register with an empty port.
                    var port = (floatingServer as ServerPortData)?.Port ?? string.Empty;
                    // overwrite is always false here; testCheckout comes from the caller.
                    if (!floatingServerManager.FloatingServerRepository.RegisterFloatingServer(floatingServer.Server, port, false, testCheckout, out var error))
                    {
                        hadErrors = true;
                        floatingServer.ConnectionError = error;

                        // Cryptlex only keeps one server, all failed servers will be removed from the list after the return of each cryptlexFloatingServerRepository.RegisterFloatingServer.
                        if (!addedCryptlexWarningMessage && floatingServerManager.LicenseSystem == LicenseSystem.Cryptlex)
                        {
                            addedCryptlexWarningMessage = true;
                            errorMessages.Add(StrCryptlexServersMayDisappear);
                        }
                    }
                    else
                    {
                        // Clears any error left by an earlier pass once the row registers.
                        floatingServer.ConnectionError = null;
                    }
                }
            }
            // Every row of every enabled manager is attempted even after a failure, so all rows
            // end with a current error state.
            return !hadErrors;
        }

        public void Refresh()
        {
            foreach (var floatingServerManager in floatingServerManagers)
            {
                // Reloads each manager from its repository, discarding unsaved edits and row
                // errors.
                floatingServerManager.Refresh();
            }
        }

        private readonly ITranslator translator;
        private FloatingServerManager selectedFloatingServerManager;
        private bool initiallyHadServers;
    }
}
