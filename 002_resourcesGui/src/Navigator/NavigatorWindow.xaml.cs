/*
 * Builds the window from its XAML and gives it a navigator data context; InitializeComponent runs
 * first because that data context's constructor hooks window events and opens the home page.
 */
using System.Collections.Generic;

namespace resourcesGui.Navigator
{
    /// <summary>
    /// Interaction logic for NavigatorWindow.xaml
    /// </summary>
    public partial class NavigatorWindow
    {
        public NavigatorWindow(List<object> services, ITranslator translator, INavigatorHomePageGenerator homePageGenerator, string applicationTitle = null)
        {
            InitializeComponent();
            DataContext = new NavigatorDataContext(this, services, translator, homePageGenerator, applicationTitle);
        }
    }
}
