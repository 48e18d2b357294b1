using resourcesGui.Navigator;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// UserControl for offline deactivation.
    /// </summary>
    public partial class OfflineDeactivationPageControl : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OfflineDeactivationPageControl"/> class.
        /// </summary>
        public OfflineDeactivationPageControl(NavigatorDataContext navigatorDataContext, LicenseListItem license)
        {
            // InitializeComponent runs before the data context is set, so the bindings resolve
            // against a fully built control.
            this.InitializeComponent();

            // The argument order differs from the activation page: the control comes before the
            // license.
            DataContext = new OfflineDeactivationPageDataContext(navigatorDataContext, this, license);
        }

        /// <summary>
        /// Overrides internal redirect behaviour, instead start a new process with the URI.
        /// </summary>
        private void OnHyperlinkRequested(object sender, RequestNavigateEventArgs e)
        {
            // The link is handed to the shell to open in its default handler; e.Handled stops
            // in-control navigation.
            Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri) { UseShellExecute = true });
            e.Handled = true;
        }
    }
}
