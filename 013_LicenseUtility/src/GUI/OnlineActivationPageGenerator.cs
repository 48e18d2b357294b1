using resourcesGui.Navigator;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// <see cref="INavigatorHomePageGenerator"/>
    /// </summary>
    public class OnlineActivationPageGenerator : INavigatorHomePageGenerator
    {
        /// <summary>
        /// Generate the home page.
        /// </summary>
        /// <param name="navigatorDataContext">Data context of <see cref="NavigatorWindow"/>.</param>
        /// <returns>Returns the generated home page.</returns>
        public NavigatorPageDataContext GenerateHomePage(NavigatorDataContext navigatorDataContext)
        {
            // The page returned is the control's DataContext. The ! does no runtime check, so a
            // DataContext of any other type would make this method return null.
            OnlineActivationPageControl onlineActivationPageControl = new OnlineActivationPageControl(navigatorDataContext);

            // Since onlineActivationPageControl is a user control
            // DataContext can't be null and its type can't be other than OnlineActivationPageDataContext,
            // so we can safely execute the lines below.
            return (onlineActivationPageControl.DataContext as OnlineActivationPageDataContext)!;
        } // end of GenerateHomePage()
    } // end of class OnlineActivationPageGenerator
}
