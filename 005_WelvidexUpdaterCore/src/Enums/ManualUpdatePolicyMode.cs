namespace Welvidex.Updater.Core.Enums
{
    /// <summary>
    /// Represents the manual update policy mode from GPO registry settings
    /// </summary>
    internal enum ManualUpdatePolicyMode
    {
        /// <summary>
        /// Users can manually check for updates (default behavior)
        /// </summary>
        Allowed,

        /// <summary>
        /// Users can view updates but cannot trigger installations
        /// </summary>
        ViewOnly,

        /// <summary>
        /// Updates are fully managed - no user interaction allowed
        /// </summary>
        FullyManaged
    }
}
