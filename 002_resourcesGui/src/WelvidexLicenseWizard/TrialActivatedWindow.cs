/*
 * Code-behind for a license wizard window that loads its XAML and can clone itself into a new
 * instance sharing the same wizard data.
 */
using System.Windows;

namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for TrialActivatedWindow.xaml
    /// </summary>
    public partial class TrialActivatedWindow : LicenseWizardBaseWindow
    {
        public TrialActivatedWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }
        public override LicenseWizardBaseWindow Clone()
        {
            return new TrialActivatedWindow(data);
        }
    }
}
