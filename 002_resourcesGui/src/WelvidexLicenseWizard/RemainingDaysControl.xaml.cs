/*
 * Code-behind for a user control that does nothing beyond loading its XAML layout.
 */
using System.Windows.Controls;

namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Interaction logic for RemainingDaysControl.xaml
    /// </summary>
    public partial class RemainingDaysControl : UserControl
    {
        public RemainingDaysControl()
        {
            InitializeComponent();
        }
    }
}
