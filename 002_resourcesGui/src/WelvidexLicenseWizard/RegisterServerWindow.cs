/*
 * Code-behind for a license wizard window that only loads its XAML; Clone builds a fresh window of
 * the same kind around the same wizard data object the base holds.
 */
using System.Windows;
using System.Windows.Controls;
using Welvidex.License.Wizard.Services;
using System.Windows.Threading;

namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for RegisterServerWindow.xaml
    /// </summary>
    public partial class RegisterServerWindow : LicenseWizardBaseWindow
    {
        public RegisterServerWindow(LicenseWizardData data) : base(data)
        {
            InitializeComponent();
        }
        public override LicenseWizardBaseWindow Clone()
        {
            return new RegisterServerWindow(data);
        }
    }
}
