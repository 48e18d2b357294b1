/*
 * Runs the program's command-line mode. Handle checks for arguments, attaches to the parent
 * console, reads an optional leading action word, then sends control to help output, activation or
 * license return, and reports the outcome through an out ErrorCodes value. ParseCommandType
 * removes the action word from the shared argument list, so ParseKeys and the "/all" test see only
 * the key arguments and rely on that removal having happened first. License managers come from a
 * factory supplied by the caller and are searched in list order for the first one whose CheckKey
 * accepts the activation ID, while deactivation is chosen by the concrete manager type.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using LicenseUtility.GUI;
using Welvidex.Protection.Managed;

namespace LicenseUtility
{
    /// <summary>
    /// To perform activation or deactivation without opening the GUI of the License Utility, specific command line arguments can be passed.
    /// </summary>
    /// <remarks>
    /// <para>
    /// Command line handling flows as follows:
    /// </para>
    /// <list type="bullet">
    /// <item><description>If no parameters found in the CLI, the License Utility GUI opens.</description></item>
    /// <item><description>If parameters are provided, the requested action is attempted while the GUI remains shut.</description></item>
    /// <item><description>If no action is specified, activation is considered by default.</description></item>
    /// </list>
    /// <para>
    /// Command line arguments handling logic:
    /// </para>
    /// <list type="table">
    /// <listheader>
    /// <term>Input parameter(s)</term>
    /// <description>Result</description>
    /// </listheader>
    /// <item>
    /// <term>[activate] /SN:string_SerialNumber /ACTID:string_ActivationId</term>
    /// <description>Finds the license manager accepting the given activation ID and performs an online license activation.</description>
    /// </item>
    /// <item>
    /// <term>help</term>
    /// <description>Outputs the help menu, and informs about available commands.</description>
    /// </item>
    /// <item>
    /// <term>return /SN:string_SerialNumber /ACTID:string_ActivationId</term>
    /// <description>Attempts to return the license specified by the serial number and activation ID.</description>
    /// </item>
    /// <item>
    /// <term>return /all</term>
    /// <description>Attempts to return all active licenses.</description>
    /// </item>
    /// <item>
    /// <term>Invalid keys</term>
    /// <description>The list of accepted parameters is rendered and the application shuts down.</description>
    /// </item>
    /// </list>
    /// </remarks>
    internal static class CommandLineHandler
    {
        /// <summary>
        /// Outcome of a command run; Main returns it cast to int, so it becomes the process exit
        /// code (0 or 1).
        /// </summary>
        public enum ErrorCodes
        {
            Ok = 0,
            Error = 1
        }

        /// <summary>
        /// None means the first argument matched no action word; Handle turns it into Activate, so
        /// bare key arguments still activate.
        /// </summary>
        public enum CommandActions
        {
            None = 0,
            Help = 1,
            Activate = 2,
            Return = 3
        }

        /// <summary>
        /// Switch names are matched as "/NAME:" prefixes (or "/all" alone) without regard to case,
        /// so "/sn:" works the same as "/SN:".
        /// </summary>
        private const string ARGUMENT_NAME_SERIAL_NUMBER = "SN";
        private const string ARGUMENT_NAME_ACTIVATION_ID = "ACTID";
        private const string ARGUMENT_NAME_ALL = "all";
        private const string ACTION_HELP = "help";
        private const string ACTION_ACTIVATE = "activate";
        private const string ACTION_RETURN = "return";
        private const string EXAMPLE_SERIAL_NUMBER = "999977-FR-YCSAJ38";
        private const string EXAMPLE_ACTIVATION_ID = "SP5M-P80A-K52U-ZAS1-Y39N-2GUX-64C8-UP0P";

        /// <summary>
        /// Builds every usage line from the same constants the parser checks, so renaming a switch
        /// here also changes what the help text shows.
        /// </summary>
        private static void OutputHelp()
        {
            Console.WriteLine("WELVIDEX License Utility command line help:");
            Console.WriteLine($"{Environment.NewLine}Activate a license specified by Serial Number and Activation ID:");
            OutputHelpExample($"{ACTION_ACTIVATE} /{ARGUMENT_NAME_SERIAL_NUMBER}:{EXAMPLE_SERIAL_NUMBER} /{ARGUMENT_NAME_ACTIVATION_ID}:{EXAMPLE_ACTIVATION_ID}");
            OutputHelpExample($"/{ARGUMENT_NAME_SERIAL_NUMBER}:{EXAMPLE_SERIAL_NUMBER} /{ARGUMENT_NAME_ACTIVATION_ID}:{EXAMPLE_ACTIVATION_ID}");
            Console.WriteLine($"{Environment.NewLine}Deactivate a license specified by Serial Number and Activation ID:");
            OutputHelpExample($"{ACTION_RETURN} /{ARGUMENT_NAME_SERIAL_NUMBER}:{EXAMPLE_SERIAL_NUMBER} /{ARGUMENT_NAME_ACTIVATION_ID}:{EXAMPLE_ACTIVATION_ID}");
            Console.WriteLine($"{Environment.NewLine}Deactivate all licenses:");
            OutputHelpExample($"{ACTION_RETURN} /{ARGUMENT_NAME_ALL}");
            Console.WriteLine($"{Environment.NewLine}Display this help menu:");
            OutputHelpExample($"{ACTION_HELP}");
        }

        /// <summary>
        /// ProcessName has no extension, so ".exe" is appended to print a runnable command line
        /// prefixed by a tab.
        /// </summary>
        private static void OutputHelpExample(string arguments)
        {
            Console.WriteLine($"\t{Process.GetCurrentProcess().ProcessName}.exe {arguments}");
        }

        /// <summary>
        /// A null or empty message falls back to a generic hint; DeactivateLicense can produce this
        /// case, for example for a manager type its switch does not list, which returns false
        /// without setting a message.
        /// </summary>
        private static void OutputError(string message)
        {
            if (string.IsNullOrEmpty(message))
            {
                Console.WriteLine("An error has occurred! Double-check if the provided serial number and activation keys are correct.");
                return;
            }
            Console.WriteLine($"Error: {message}");
        }

        private static void OutputSuccess()
        {
            Console.WriteLine("Success!");
        }

        /// <summary>
        /// Returns false only when args is empty, which tells Main to open the GUI; any other input
        /// returns true, even on failure, so the GUI stays closed and errorCode carries the result.
        /// args is changed in place by ParseCommandType, and Main passes a fresh list.
        /// </summary>
        internal static bool Handle(List<string> args, Func<List<LicenseUtilityManagerCs>> GetLicenseManagers, out ErrorCodes errorCode)
        {
            errorCode = ErrorCodes.Ok;
            // Checking for emptiness first also keeps ParseCommandType's args[0] access in range.
            if (!args.Any())
            {
                // No commands received, perform no action
                return false;
            }

            // Make sure we can see the outputs of the commands
            ConsoleAttacher.Attach();
            // Starts the output on a new line, apart from whatever the parent console had already
            // printed.
            Console.WriteLine();

            // Parse the commands
            ParseCommandType(args, out CommandActions commandType);
            // Example: "/SN:a /ACTID:b" has no action word, so nothing is removed, both arguments
            // stay, and activation runs with them.
            if (commandType == CommandActions.None)
            {
                Console.WriteLine("No action has been specified. Activation is considered by default...");
                Console.WriteLine();
                commandType = CommandActions.Activate;
            }

            switch (commandType)
            {
                // Help leaves errorCode at Ok, even when other arguments follow the word help.
                case CommandActions.Help:
                    OutputHelp();
                    break;
                case CommandActions.Activate:
                    HandleActivateAction(args, GetLicenseManagers, out errorCode);
                    break;
                case CommandActions.Return:
                    HandleReturnAction(args, GetLicenseManagers, out errorCode);
                    break;
            }

            return true;
        }

        /// <summary>
        /// Parses the keys, picks the first manager that accepts the activation ID, then calls
        /// ActivateOnline. Each failure (bad arguments, no manager, activation refused) sets Error
        /// and prints a reason.
        /// </summary>
        internal static void HandleActivateAction(List<string> args, Func<List<LicenseUtilityManagerCs>> GetLicenseManagers, out ErrorCodes errorCode)
        {
            errorCode = ErrorCodes.Ok;

            // Parse the license keys
            if (!ParseKeys(args, out string serialNumber, out string activationKey))
            {
                // Wrong argument count or a missing or empty value prints the full help instead of
                // a specific error.
                errorCode = ErrorCodes.Error;
                OutputHelp();
                return;
            }

            // Activate the license
            Console.WriteLine($"Attempting to activate a license by using the Serial Number {serialNumber} and Activation ID {activationKey}...");

            // The factory runs here, and FirstOrDefault stops at the first manager whose CheckKey
            // returns true, so list order decides which manager activates a key that more than one
            // accepts.
            var licenseManager = GetLicenseManagers.Invoke().FirstOrDefault(x => x.CheckKey(activationKey, false));
            if (licenseManager == null)
            {
                errorCode = ErrorCodes.Error;
                OutputError("Invalid Activation ID.");
                return;
            }

            // ActivateOnline fills this by ref only on failure paths it chooses; if it stays null,
            // OutputError prints the generic hint.
            string errorMessage = null;
            bool result = licenseManager.ActivateOnline(activationKey, serialNumber, ref errorMessage);
            if (result)
            {
                OutputSuccess();
            }
            else
            {
                errorCode = ErrorCodes.Error;
                OutputError(errorMessage);
            }
        }

        internal static void HandleReturnAction(List<string> args, Func<List<LicenseUtilityManagerCs>> GetLicenseManagers, out ErrorCodes errorCode)
        {
            errorCode = ErrorCodes.Ok;
            // "/all" counts only when it is the sole argument left after the action word is
            // removed; "return /all /SN:x" falls through to key parsing and fails its count check.
            bool isWildcard = args.Count == 1 && args.Any(arg => arg.Equals($"/{ARGUMENT_NAME_ALL}", StringComparison.InvariantCultureIgnoreCase));
            if (isWildcard)
            {
                // Deactivate all
                Dictionary<LicenseUtilityManagerCs, List<LicenseDataCs>> activeLicenses = GetLicenseManagers.Invoke().ToDictionary(m => m, m => GetReturnableLicenses(m).ToList());
                // The ToList inside ToDictionary fully evaluates each manager's lazy sequence
                // here, so the set of licenses is fixed before any deactivation starts.
                int amountOfActiveLicenses = activeLicenses.Sum(x => x.Value.Count);
                if (amountOfActiveLicenses == 0)
                {
                    // Finding nothing to return counts as an error, not as a successful no-op.
                    errorCode = ErrorCodes.Error;
                    Console.WriteLine("Couldn't find any active license.");
                    return;
                }
                Console.WriteLine($"Amount of active licenses found: {amountOfActiveLicenses}. Attempting to deactivate...");

                int count = 0;
                // activeLicenseIndex numbers licenses 1..N across all managers; count tallies only
                // successes.
                int activeLicenseIndex = 0;
                foreach (var entry in activeLicenses)
                {
                    foreach (var activeLicenseData in entry.Value)
                    {
                        Console.WriteLine($"{++activeLicenseIndex}. {LicenseListItem.GetProductDisplayName(activeLicenseData, null)} - Serial Number: {activeLicenseData.serialNumber}, Activation ID: {activeLicenseData.key}...");

                        string errorMessage = null;
                        bool result = DeactivateLicense(entry.Key, activeLicenseData, out errorMessage);
                        if (result)
                        {
                            ++count;
                            OutputSuccess();
                        }
                        else
                        {
                            OutputError(errorMessage);
                        }

                        // Prints a blank line between entries only, by comparing the running index
                        // with the total, so there is none after the last entry.
                        if (activeLicenseIndex != amountOfActiveLicenses)
                        {
                            Console.WriteLine();
                        }
                    }
                }
                // Any single failed deactivation makes the whole run report Error, even if the
                // rest succeeded.
                if (count != amountOfActiveLicenses)
                {
                    errorCode = ErrorCodes.Error;
                }
                return;
            }

            // Parse the license keys
            if (!ParseKeys(args, out string serialNumber, out string activationKey))
            {
                errorCode = ErrorCodes.Error;
                OutputHelp();
                return;
            }

            // The single-license path uses the same manager lookup as activation; the serial
            // number from the arguments is used only in messages, never for matching.
            var licenseManager = GetLicenseManagers.Invoke().FirstOrDefault(x => x.CheckKey(activationKey, false));
            if (licenseManager == null)
            {
                errorCode = ErrorCodes.Error;
                OutputError("Invalid Activation ID.");
                return;
            }

            bool deactivationResult = false;
            string deactivationErrorMessage = null;
            // Matches on the key alone, ignoring case, among both active and cloud floating
            // licenses of the chosen manager.
            var licenseData = GetReturnableLicenses(licenseManager).FirstOrDefault(x => x.key.Equals(activationKey, StringComparison.InvariantCultureIgnoreCase));
            // When nothing matches, deactivationResult stays false, so the shared branch below
            // reports this message as an error.
            if (licenseData == null)
            {
                deactivationErrorMessage = $"No license has been found with the Serial Number {serialNumber} and Activation ID {activationKey}!";
            }
            else
            {
                Console.WriteLine($"Attempting to deactivate {LicenseListItem.GetProductDisplayName(licenseData, null)} (Serial Number: {serialNumber}, Activation ID: {activationKey})...");
                deactivationResult = DeactivateLicense(licenseManager, licenseData, out deactivationErrorMessage);
            }
            if (deactivationResult)
            {
                OutputSuccess();
            }
            else
            {
                errorCode = ErrorCodes.Error;
                OutputError(deactivationErrorMessage);
            }
        }

        /// <summary>
        /// Lazy sequence: first the manager's active licenses, then, only for
        /// CryptlexLicenseUtilityManagerCs, its cloud floating licenses. Nothing is fetched until
        /// it is enumerated.
        /// </summary>
        internal static IEnumerable<LicenseDataCs> GetReturnableLicenses(LicenseUtilityManagerCs licenseUtilityManager)
        {
            foreach (var license in licenseUtilityManager.GetAllActiveLicenses())
            {
                yield return license;
            }
            if (licenseUtilityManager is CryptlexLicenseUtilityManagerCs cryptlexUtilityManager)
            {
                foreach (var license in cryptlexUtilityManager.GetCloudFloatingLicenses())
                {
                    yield return license;
                }
            }
        }

        /// <summary>
        /// Dispatches on the manager's concrete type. FlexLicenseUtilityManagerCs deactivates by
        /// key; CryptlexLicenseUtilityManagerCs needs CryptlexLicenseDataCs and deactivates by its
        /// productId. Any other manager type matches no case and returns false with errorMessage
        /// still null.
        /// </summary>
        internal static bool DeactivateLicense(LicenseUtilityManagerCs licenseManager, LicenseDataCs licenseData, out string errorMessage)
        {
            errorMessage = null;
            bool deactivationResult = false;
            switch (licenseManager)
            {
                case FlexLicenseUtilityManagerCs flexUtilityManager:
                    deactivationResult = flexUtilityManager.DeactivateOnline(licenseData.key, ref errorMessage);
                    break;
                case CryptlexLicenseUtilityManagerCs cryptlexUtilityManager:
                    // Only a CryptlexLicenseDataCs carries the productId this manager's Deactivate
                    // takes; other data types get a not-found message.
                    if (licenseData is CryptlexLicenseDataCs cryptlexLicenseData)
                    {
                        deactivationResult = cryptlexUtilityManager.Deactivate(cryptlexLicenseData.productId, ref errorMessage);
                    }
                    else
                    {
                        errorMessage = "No license has been found with the specified Activation ID!";
                    }
                    break;
            }
            return deactivationResult;
        }

        /// <summary>
        /// Compares only args[0], so an action word anywhere else is not recognised and is left as
        /// an ordinary argument.
        /// </summary>
        internal static void ParseCommandType(List<string> args, out CommandActions commandType)
        {
            commandType = CommandActions.None;
            if (args[0].Equals(ACTION_HELP, StringComparison.CurrentCultureIgnoreCase))
            {
                commandType = CommandActions.Help;
            }
            else if (args[0].Equals(ACTION_ACTIVATE, StringComparison.CurrentCultureIgnoreCase))
            {
                commandType = CommandActions.Activate;
            }
            else if (args[0].Equals(ACTION_RETURN, StringComparison.CurrentCultureIgnoreCase))
            {
                commandType = CommandActions.Return;
            }

            // Removes the word only when one was recognised, so in "help" the list becomes empty
            // and in "return /all" only "/all" is left.
            if (commandType != CommandActions.None)
            {
                args.RemoveAt(0);
            }
        }

        /// <summary>
        /// Gets the license keys from the command line arguments.
        /// </summary>
        /// <param name="args">The list of arguments to parse.</param>
        /// <param name="serialNumber">The parsed serial number.</param>
        /// <param name="activationKey">The parsed activation key.</param>
        /// <returns>A flag whether the activation keys were successfully parsed.</returns>
        private static bool ParseKeys(List<string> args, out string serialNumber, out string activationKey)
        {
            serialNumber = null;
            activationKey = null;
            // Exactly two arguments must remain after the action word, for example "/SN:x" and
            // "/ACTID:y" in either order; a third argument of any kind fails.
            if (args.Count != 2)
            {
                return false;
            }
            // If two arguments share a prefix, FirstOrDefault takes the first one, and the other
            // value stays null, so the check at the end fails.
            string serialNumberArgument = args.FirstOrDefault(arg => arg.StartsWith($"/{ARGUMENT_NAME_SERIAL_NUMBER}:", StringComparison.InvariantCultureIgnoreCase));
            if (serialNumberArgument != null)
            {
                // Substring drops the prefix: "/SN:abc" has a 4-character prefix, leaving "abc".
                serialNumber = serialNumberArgument.Substring($"/{ARGUMENT_NAME_SERIAL_NUMBER}:".Length);
            }
            string activationKeyArgument = args.FirstOrDefault(arg => arg.StartsWith($"/{ARGUMENT_NAME_ACTIVATION_ID}:", StringComparison.InvariantCultureIgnoreCase));
            if (activationKeyArgument != null)
            {
                activationKey = activationKeyArgument.Substring($"/{ARGUMENT_NAME_ACTIVATION_ID}:".Length);
            }

            // A present switch with nothing after the colon, such as "/SN:", leaves an empty
            // string and fails here like a missing one.
            return !string.IsNullOrEmpty(serialNumber) && !string.IsNullOrEmpty(activationKey);
        }
    }

    /// <summary>
    /// AttachConsole with -1 attaches to the console of the parent process, so Console output from
    /// the command-line path appears in the console the program was started from.
    /// </summary>
    internal static class ConsoleAttacher
    {
        const int ATTACH_PARENT_PROCESS = -1;

        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        static extern bool AttachConsole(int processId);

        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        static extern bool FreeConsole();

        public static void Attach()
        {
            AttachConsole(ATTACH_PARENT_PROCESS);
        }
    }
}
