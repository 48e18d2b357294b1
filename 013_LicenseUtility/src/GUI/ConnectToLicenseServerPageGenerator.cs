using resourcesGui.Navigator;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// This class is intended to create an instance of a NavigatorPageDataContext with type ConnectToLicenseServerPageDataContext.
    /// </summary>
    public class ConnectToLicenseServerPageGenerator : INavigatorHomePageGenerator
    {
        /// <summary>
        /// Creates the ConnectToLicenseServerPageDataContext.
        /// </summary>
        /// <param name="navigatorDataContext">The datacontext with some navigation functionalities.</param>
        /// <returns>A Connect to license server page.</returns>
        public NavigatorPageDataContext GenerateHomePage(NavigatorDataContext navigatorDataContext)
        {
            var pageControl = new ConnectToLicenseServerPageControl(navigatorDataContext);
            // The page's data context must be a ConnectToLicenseServerPageDataContext; otherwise
            // the "as" cast makes this return null.
            return pageControl.DataContext as ConnectToLicenseServerPageDataContext;
        }

    }
}
