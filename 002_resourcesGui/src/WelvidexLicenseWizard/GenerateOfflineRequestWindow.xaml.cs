namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for GenerateOfflineRequestWindow.xaml
    /// </summary>
    public partial class GenerateOfflineRequestWindow : LicenseWizardBaseWindow
    {
        public GenerateOfflineRequestWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }

        public override LicenseWizardBaseWindow Clone()
        {
            return new GenerateOfflineRequestWindow(data);
        }
    }
}
