namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for CloseToExpirationWindow.xaml
    /// </summary>
    public partial class CloseToExpirationWindow : LicenseWizardBaseWindow
    {
        public CloseToExpirationWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }

        public override LicenseWizardBaseWindow Clone()
        {
            return new CloseToExpirationWindow(data);
        }
    }
}
