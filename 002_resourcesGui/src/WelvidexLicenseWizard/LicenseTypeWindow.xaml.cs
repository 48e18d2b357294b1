namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for LicenseTypeWindow.xaml
    /// </summary>
    public partial class LicenseTypeWindow : LicenseWizardBaseWindow
    {
        public LicenseTypeWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }

        public override LicenseWizardBaseWindow Clone()
        {
            return new LicenseTypeWindow(data);
        }
    }
}
