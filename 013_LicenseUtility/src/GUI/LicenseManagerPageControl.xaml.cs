/*
 * Code-behind for the license manager page: it builds a LicenseManagerPageDataContext over the
 * navigator and this control, and makes the F5 key call that context's Refresh.
 */
using resourcesGui;
using resourcesGui.Navigator;
using System.Windows;
using System.Windows.Controls;
using Welvidex.Protection.Managed;
using System.Windows.Input;

namespace LicenseUtility.GUI
{
	public partial class LicenseManagerPageControl : UserControl
	{
		public LicenseManagerPageControl(NavigatorDataContext navigatorDataContext)
		{
			InitializeComponent();

			DataContext = new LicenseManagerPageDataContext(navigatorDataContext, this);
            KeyUp += (sender, e) =>
            {
                if(e.Key == Key.F5)
                    (this.DataContext as LicenseManagerPageDataContext)?.Refresh();
            };
        }
	}
}
