using resourcesGui.Navigator;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// <see cref="INavigatorHomePageGenerator"/>
    /// </summary>
    public class OfflineDeactivationPageGenerator : INavigatorHomePageGenerator
    {
        /// <summary>
        /// The license is kept so that every generated home page is built for the same license
        /// item.
        /// </summary>
        private LicenseListItem license;

        public OfflineDeactivationPageGenerator(LicenseListItem license)
        {
            this.license = license;
        }

        /// <summary>
        /// Generate the home page.
        /// </summary>
        /// <param name="navigatorDataContext">Data context of <see cref="NavigatorWindow"/>.</param>
        /// <returns>Returns the generated home page.</returns>
        public NavigatorPageDataContext GenerateHomePage(NavigatorDataContext navigatorDataContext)
        {
            OfflineDeactivationPageControl offlineDeactivationPageControl = new OfflineDeactivationPageControl(navigatorDataContext, license);
            // The control constructor always assigns an OfflineDeactivationPageDataContext, so the
            // cast is non-null here. The ! only silences the nullable warning.
            return (offlineDeactivationPageControl.DataContext as OfflineDeactivationPageDataContext)!;
        } // end of GenerateHomePage()
    } // end of public class OfflineDeactivationPageGenerator
}
