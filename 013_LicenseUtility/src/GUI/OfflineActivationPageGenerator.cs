/*
 * Navigator page generator for offline activation: it holds an optional activation key and serial
 * number and, when asked for the home page, builds an OfflineActivationPageControl with them.
 */
using Welvidex.Protection.Managed;
using resourcesGui;
using resourcesGui.Navigator;

namespace LicenseUtility.GUI
{
    public class OfflineActivationPageGenerator : INavigatorHomePageGenerator
    {
        private string? activationKey;
        private string? serialNumber;

        public OfflineActivationPageGenerator()
        {
        }

        public OfflineActivationPageGenerator(string? activationKey, string? serialNumber)
        {
            this.activationKey = activationKey;
            this.serialNumber = serialNumber;
        }

        public NavigatorPageDataContext? GenerateHomePage(NavigatorDataContext navigatorDataContext)
        {
            // Returns null when the control's DataContext is not an
            // OfflineActivationPageDataContext.
            return new OfflineActivationPageControl(navigatorDataContext, activationKey, serialNumber).DataContext as OfflineActivationPageDataContext;
        }
    }
}
