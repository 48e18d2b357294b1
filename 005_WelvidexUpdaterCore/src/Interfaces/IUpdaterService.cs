using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Core.Interfaces
{
    /// <summary>
    /// Interface for updater service operations triggered by the manager.
    /// Provides core update operations that are exposed through named pipes
    /// for manager-service communication.
    /// </summary>
    internal interface IUpdaterService
    {
        /// <summary>
        /// Triggers an update check for the specified product
        /// </summary>
        /// <param name="registration">The product registration to check for updates</param>
        /// <returns>A task representing the asynchronous operation</returns>
        Task TriggerUpdateCheckAsync(ProductRegistration registration);

        /// <summary>
        /// Triggers installation of a specific version for the specified product
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current installed version</param>
        /// <param name="targetVersion">The target version to install</param>
        /// <returns>A task representing the asynchronous operation</returns>
        Task TriggerInstallationAsync(string productName, FullVersion currentVersion, FullVersion targetVersion);

        /// <summary>
        /// Defers an update for the specified product and version (user chooses "Later")
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current installed version</param>
        /// <param name="targetVersion">The target version being deferred</param>
        /// <returns>A task representing the asynchronous operation</returns>
        Task DeferUpdateAsync(string productName, FullVersion currentVersion, FullVersion targetVersion);

        /// <summary>
        /// Skips a specific build for the specified product
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current installed version</param>
        /// <param name="targetVersion">The target version being skipped</param>
        /// <returns>A task representing the asynchronous operation</returns>
        Task SkipBuildAsync(string productName, FullVersion currentVersion, FullVersion targetVersion);

        /// <summary>
        /// Permanently disables updates for the specified product
        /// </summary>
        /// <param name="productName">The name of the product to never update</param>
        /// <param name="currentVersion">The current installed version</param>
        /// <returns>A task representing the asynchronous operation</returns>
        Task NeverUpdateProductAsync(string productName, FullVersion currentVersion);

        /// <summary>
        /// Checks if the updater can exit safely without user intervention
        /// </summary>
        /// <returns>True if safe to exit automatically, false if user intervention required</returns>
        bool CanExitSafely();

        /// <summary>
        /// Requests a safe exit with user intervention if needed
        /// </summary>
        /// <returns>A task representing the asynchronous operation</returns>
        Task RequestExitAsync();

        /// <summary>
        /// Forces an immediate update check, bypassing the product check limiter.
        /// This will check ALL registered products for updates regardless of when they were last checked.
        /// </summary>
        /// <returns>True if force check was initiated successfully</returns>
        Task<bool> ForceUpdateCheckAsync();

        /// <summary>
        /// Checks if a force update check is currently possible.
        /// </summary>
        bool CanForceUpdateCheck { get; }
    }
}
