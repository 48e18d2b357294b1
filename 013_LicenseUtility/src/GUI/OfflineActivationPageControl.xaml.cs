using resourcesGui.Navigator;
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// UserControl for offline activation.
    /// </summary>
    public partial class OfflineActivationPageControl : UserControl
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="OfflineActivationPageControl"/> class.
        /// </summary>
        public OfflineActivationPageControl(NavigatorDataContext navigatorDataContext, string key, string serial)
        {
            // InitializeComponent runs before the data context is set, so the bindings resolve
            // against a fully built control.
            this.InitializeComponent();

            DataContext = new OfflineActivationPageDataContext(navigatorDataContext, key, serial, this);
        }

        /// <summary>
        /// Overrides internal redirect behaviour, instead start a new process with the URI.
        /// </summary>
        private void OnHyperlinkRequested(object sender, RequestNavigateEventArgs e)
        {
            // The link is handed to the shell so the default handler opens it. e.Handled stops the
            // control from navigating itself.
            Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri) { UseShellExecute = true });
            e.Handled = true;
        }
    } // end of class OfflineActivationPageControl
}
