namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for EvaluationRequestWindow.xaml
    /// </summary>
    public partial class EvaluationRequestWindow : LicenseWizardBaseWindow
    {
        public EvaluationRequestWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }

        public override LicenseWizardBaseWindow Clone()
        {
            return new EvaluationRequestWindow(data);
        }
    }
}
