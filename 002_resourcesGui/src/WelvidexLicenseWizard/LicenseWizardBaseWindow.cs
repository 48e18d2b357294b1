using System.Windows;

namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Base of the wizard windows. Building one makes it the wizard's current window and rebuilds
    /// the commands for it, before the subclass loads its XAML, so bindings see this window's set.
    /// </summary>
    public abstract class LicenseWizardBaseWindow : Window
    {
        protected LicenseWizardBaseWindow(LicenseWizardData data)
        {
            this.data = data;
            data.CurrentWindow = this;
            data.InitCommands();
            DataContext = data;
            WindowStartupLocation = WindowStartupLocation.CenterScreen;
            SizeToContent = SizeToContent.WidthAndHeight;
            ResizeMode = ResizeMode.NoResize;
        }

        /// <summary>
        /// The wizard's name, e.g. "License installation center".
        /// </summary>
        public virtual string GetTitle()
        {
            return data?.StrLicenseInstallationCenter ?? string.Empty;
        }

        public abstract LicenseWizardBaseWindow Clone();

        protected readonly LicenseWizardData data;
    }
}
