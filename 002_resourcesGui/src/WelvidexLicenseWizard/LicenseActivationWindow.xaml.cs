namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for LicenseActivationWindow.xaml
    /// </summary>
    public partial class LicenseActivationWindow : LicenseWizardBaseWindow
    {
        public LicenseActivationWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }

        public override LicenseWizardBaseWindow Clone()
        {
            return new LicenseActivationWindow(data);
        }
    }
}
