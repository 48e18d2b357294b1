/*
 * The view for connecting to a license server: after loading its markup it binds to a new
 * ConnectToLicenseServerPageDataContext, which receives the navigator context and this control.
 */
using System.Windows;
using System.Windows.Controls;
using resourcesGui;
using resourcesGui.Navigator;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// Page for connecting to a floating license server
    /// </summary>
    public partial class ConnectToLicenseServerPageControl : UserControl
    {
        public ConnectToLicenseServerPageControl(NavigatorDataContext navigatorDataContext)
        {
            InitializeComponent();
            
            DataContext = new ConnectToLicenseServerPageDataContext(navigatorDataContext, this);
        }
    }
}
