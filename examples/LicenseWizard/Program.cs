using System;
using System.Windows;
using resourcesGui.WelvidexLicenseWizard;

namespace LicenseWizardExample
{
    /// <summary>
    /// A host product starting the licence wizard: LicenseWizardExample [remaining-days] [trial|expired]
    /// e.g. "LicenseWizardExample 30" (the licence type window), "LicenseWizardExample 12 trial" (trial-activated
    /// window), "LicenseWizardExample 5" or "LicenseWizardExample -3 expired" (close-to-expiration window).
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            int remainingDays = args.Length > 0 && int.TryParse(args[0], out int days) ? days : 0;
            bool underTrial = Array.IndexOf(args, "trial") >= 0;
            bool expired = Array.IndexOf(args, "expired") >= 0;

            // A WPF host has its Application; it also makes the wizard's pack URIs resolvable.
            var application = new Application { ShutdownMode = ShutdownMode.OnExplicitShutdown };

            var licenseManager = new RefusingLicenseManager(remainingDays);
            var wizard = new LicenseWizardData("Welvidex Example", "1.0", null, licenseManager, new RefusingServerRepositories(),
                                               underTrial, expired);
            wizard.InitCustomImage();
            wizard.Start();

            Console.WriteLine("Activated: " + wizard.Activated + " " + wizard.ActivationErrorMessage);
            application.Shutdown();
            return wizard.Activated ? 0 : 1;
        }
    }
}
