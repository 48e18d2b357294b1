using System.Collections.Generic;
using Welvidex.Protection.Managed;
using resourcesGui;
using resourcesGui.Network;
using resourcesGui.Navigator;
using System.Windows.Controls;
using System.Windows.Input;

namespace LicenseUtility.GUI
{
    /// <summary>
    /// Data context for the connect to license server page
    /// </summary>
    public class ConnectToLicenseServerPageDataContext : NavigatorPageDataContext
    {
        public ConnectToLicenseServerPageDataContext(NavigatorDataContext navigatorDataContext, UserControl parentControl) : base(navigatorDataContext, parentControl)
        {
            // The workflow gets the Flex and Cryptlex managers, in that order, as its floating
            // server repositories.
            floatingServerWorkflow = new FloatingServerWorkflow(navigatorDataContext.Translator, new List<IFloatingServerRepository> { navigatorDataContext.GetService<FlexLicenseUtilityManagerCs>(), navigatorDataContext.GetService<CryptlexLicenseUtilityManagerCs>() });
            // The page navigates back only when the workflow runs this callback from Save, so
            // otherwise the page stays open.
            connectCommand = new MVVMCommand(p => floatingServerWorkflow.Save(() => NavigatorDataContext.GoBack()));
        }

        /// <summary>
        /// The page title
        /// </summary>
        public override string Title
        {
            get
            {
                return NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrConnectToServerPageTitle, "Connect to license server");
            }
        }

        /// <summary>
        /// Whether the page is shown as a full-width banner
        /// </summary>
        public override bool IsFullBanner
        {
            get { return true; }
        }

        /// <summary>
        /// Floating server workflow logic
        /// </summary>
        public FloatingServerWorkflow FloatingServerWorkflow
        {
            get { return floatingServerWorkflow; }
        }

        /// <summary>
        /// Command to connect to server
        /// </summary>
        public ICommand ConnectCommand
        {
            get { return connectCommand; }
        }

        /// <summary>
        /// Command to cancel
        /// </summary>
        public ICommand CancelCommand
        {
            get
            {
                // A new command is built on each read of this property; it navigates back without
                // saving anything.
                return new MVVMCommand(parameter => { NavigatorDataContext.GoBack(); });
            }
        }

        private readonly FloatingServerWorkflow floatingServerWorkflow;
        private readonly MVVMCommand connectCommand;
    }
}
