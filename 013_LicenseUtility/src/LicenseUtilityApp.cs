using Welvidex.Protection.Managed;
using LicenseUtility.GUI;
using resourcesGui.Navigator;
using resourcesGui.Utils;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;

namespace LicenseUtility
{
    /// <summary>
    /// Responsible for managing the User's licenses associated to Welvidex software products.
    /// </summary>
    public static class LicenseUtilityApp
    {
        [STAThread]
        public static int Main(string[] args)
        {
            // Since the x86 version is not desirable anymore, attempt to redirect to x64.
            if (RedirectToX64(args))
            {
                return 0;  // Exit the x86 process
            }

            // Validate command line
            if (CommandLineHandler.Handle(args.ToList(), () => GetLicenseManagerServices(false, false), out CommandLineHandler.ErrorCodes errorCode))
            {
                return (int)errorCode;
            }

            // Handle processing the data, then display the GUI
            SendLaunchAppEvent();
            var licenseManagers = GetLicenseManagerServices(async: false, detectLanguage: true);

            // Before running the GUI, register with the updater
            Welvidex.Protection.Managed.UpdaterRegistrationCs.RegisterWithUpdater();

            NavigatorWindow navigatorWindow = new NavigatorWindow(
                licenseManagers.Cast<object>().ToList(),
                TranslationHelp.GetInstance(licenseManagers.OfType<CryptlexLicenseUtilityManagerCs>().First()),
                new HomePageGenerator(),
                applicationTitle: null
            );

            navigatorWindow.ShowDialog();

            return 0;
        }

        /// <summary>
        /// All four managers are always created, in the order Cryptlex, Flex, QLM, Welroza, which
        /// sets the order in which command-line key matching tries them. In async mode Flex is
        /// built on the calling thread while the others run in the background.
        /// </summary>
        private static List<LicenseUtilityManagerCs> GetLicenseManagerServices(bool async = false, bool detectLanguage = true)
        {
            // Retrieve license data
            CryptlexLicenseUtilityManagerCs cryptlexUtilityManager = null;
            FlexLicenseUtilityManagerCs flexUtilityManager = null;
            QlmLicenseUtilityManagerCs qlmUtilityManager = null;
            WelrozaLicenseUtilityManagerCs welrozaUtilityManager = null;

            if (async)
            {
                var cryptlexUtilityManagerTask = Task.Run(() => new CryptlexLicenseUtilityManagerCs());
                var qlmUtilityManagerTask = Task.Run(() => new QlmLicenseUtilityManagerCs());
                var welrozaUtilityManagerTask = Task.Run(() => new WelrozaLicenseUtilityManagerCs());
                flexUtilityManager = new FlexLicenseUtilityManagerCs();

                Task.WaitAll(cryptlexUtilityManagerTask, qlmUtilityManagerTask, welrozaUtilityManagerTask);
                cryptlexUtilityManager = cryptlexUtilityManagerTask.Result;
                qlmUtilityManager = qlmUtilityManagerTask.Result;
                welrozaUtilityManager = welrozaUtilityManagerTask.Result;
            }
            else
            {
                cryptlexUtilityManager = new CryptlexLicenseUtilityManagerCs();
                flexUtilityManager = new FlexLicenseUtilityManagerCs();
                qlmUtilityManager = new QlmLicenseUtilityManagerCs();
                welrozaUtilityManager = new WelrozaLicenseUtilityManagerCs();
            }
            // 9 is the language ID used when detection is switched off.
            var languageId = detectLanguage ? LanguagesMapping.GetCurrentUILanguageId() : 9;

            List<LicenseUtilityManagerCs> licenseManagers = new List<LicenseUtilityManagerCs>() { cryptlexUtilityManager, flexUtilityManager, qlmUtilityManager, welrozaUtilityManager };
            licenseManagers.ForEach(manager => manager.SetLanguage(languageId));
            return licenseManagers;

        }

        #region Launch analytics event
        /// <summary>
        /// Sends the analytics event for launching the Welvidex License Utility.
        /// </summary>
        private static void SendLaunchAppEvent()
        {
            // Provided product name, contract (empty string if there is no contract), language IDs and provided product version should work.
            // For the version, if for some reason it is not possible to extract the version number, string.Empty should be provided.
            var rallaFenManagerCs = RallaFenManagerCs.GetAnalytics(RallaFenManagerCs.GetLicenseUtilityAppName(), string.Empty, LanguagesMapping.GetCurrentUILanguageId(), string.Empty);
            // GetAnalytics may return null, in which case no event is sent.
            rallaFenManagerCs?.SendLaunchAppEvent(string.Empty);
        }

        #endregion

        #region FORCE x64

        private static bool RedirectToX64(string[] args)
        {
            if (Environment.Is64BitProcess)
            {
                return false;
            }

            try
            {
                // Removing " (x86)" maps the 32-bit Common Files folder that a 32-bit process sees
                // to the 64-bit one.
                var x64Path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles).Replace(" (x86)", string.Empty), "Welvidex", "LicenseUtilityX64.exe");
                if (File.Exists(x64Path))
                {
                    // Only command-line runs wait and share the console, so the 64-bit child's
                    // output and completion happen in the caller's terminal.
                    var waitForExit = args.Length != 0;
                    if (waitForExit)
                    {
                        ConsoleAttacher.Attach();
                    }

                    var startInfo = new ProcessStartInfo
                    {
                        FileName = x64Path,
                        Arguments = string.Join(" ", args.Select(arg => "\"" + arg + "\"")),
                        UseShellExecute = false
                    };
                    var redirectedProcess = Process.Start(startInfo);
                    if (waitForExit && redirectedProcess != null)
                    {
                        redirectedProcess.WaitForExit();
                    }
                    // The child's exit code is not passed on; Main returns 0 after any successful
                    // start.
                    return true;
                }
                Trace.WriteLine($"Error: {x64Path} not found.");
            }
            catch (Exception ex)
            {
                Console.WriteLine("Error launching x64 version: " + ex.Message);
            }
            // If the 64-bit build is missing or fails to start, the program carries on as a 32-bit
            // process.
            return false;
        }

        #endregion
    }
}
