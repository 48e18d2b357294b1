namespace Welvidex.Updater.Core.Constants
{
    /// <summary>
    /// Constants for pipe request types to avoid magic strings throughout the codebase
    /// </summary>
    internal static class RequestTypes
    {
        /// <summary>
        /// Request to register a new product (sent to service)
        /// </summary>
        public const string RegisterProduct = "register-product";

        /// <summary>
        /// Request to unregister a product (sent to service)
        /// </summary>
        public const string UnregisterProduct = "unregister-product";

        /// <summary>
        /// Request from updater to service when user initiates a self-update check via the manager UI.
        /// Triggers a manual update check for the Welvidex Updater itself.
        /// </summary>
        public const string NotifySelfUpdate = "notify-self-update";

        /// <summary>
        /// Request from downloader/installer to manager to show the main window (Manager mode).
        /// Sent when user clicks on tray notification balloon.
        /// </summary>
        public const string ShowManager = "show-manager";
    }
}
