/*
 * Hosts the online activation view and binds it to a page data context built from the shared
 * navigator context and this control itself.
 */
using System.Windows.Controls;
using resourcesGui.Navigator;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// Interaction logic for OnlineActivationPageControl.xaml
    /// </summary>
    public partial class OnlineActivationPageControl : UserControl
    {
        public OnlineActivationPageControl(NavigatorDataContext navigatorDataContext)
        {
            InitializeComponent();

            DataContext = new OnlineActivationPageDataContext(navigatorDataContext, this);
        }
    }
}
