using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Core.Interfaces
{
    /// <summary>
    /// Interface for managing update skip preferences stored in registry
    /// </summary>
    internal interface IUpdateSkipPreferenceManager
    {
        /// <summary>
        /// Saves a skip preference to registry
        /// </summary>
        /// <param name="preference">The preference to save</param>
        Task SaveSkipPreferenceAsync(UpdateSkipPreference preference);

        /// <summary>
        /// Gets skip preference for a product and version
        /// </summary>
        /// <param name="productName">Product name</param>
        /// <param name="currentVersion">Current version</param>
        /// <param name="targetVersion">Target version</param>
        /// <returns>Skip preference or null if none exists</returns>
        Task<UpdateSkipPreference?> GetSkipPreferenceAsync(string productName, PartialVersion currentVersion, FullVersion targetVersion);

        /// <summary>
        /// Gets all skip preferences for a specific product
        /// </summary>
        /// <param name="productName">Product name to filter by</param>
        /// <returns>Collection of skip preferences for the specified product</returns>
        Task<IEnumerable<UpdateSkipPreference>> GetAllPreferencesForProductAsync(string productName);

        /// <summary>
        /// Gets all skip preferences
        /// </summary>
        /// <returns>Collection of all skip preferences</returns>
        Task<IEnumerable<UpdateSkipPreference>> GetAllPreferencesAsync();

        /// <summary>
        /// Removes a skip preference
        /// </summary>
        /// <param name="productName">Product name</param>
        /// <param name="currentVersion">Current version</param>
        /// <param name="targetVersion">Target version</param>
        /// <param name="skipType">Type of skip preference to remove</param>
        Task RemoveSkipPreferenceAsync(string productName, PartialVersion currentVersion, FullVersion targetVersion, SkipType skipType);

        /// <summary>
        /// Removes all skip preferences for a product version
        /// </summary>
        /// <param name="productName">Product name</param>
        /// <param name="version">Version to clear</param>
        Task RemoveAllPreferencesForProductAsync(string productName, PartialVersion version);

        /// <summary>
        /// Cleans up obsolete preferences for products that are no longer registered
        /// </summary>
        /// <param name="registeredProducts">Currently registered products</param>
        Task CleanupObsoletePreferencesAsync(IEnumerable<ProductRegistration> registeredProducts);

        /// <summary>
        /// Determines if an update should be skipped based on current preferences
        /// </summary>
        /// <param name="productName">Product name</param>
        /// <param name="currentVersion">Current version</param>
        /// <param name="targetVersion">Target version</param>
        /// <returns>True if update should be skipped</returns>
        Task<bool> ShouldSkipUpdateAsync(string productName, PartialVersion currentVersion, FullVersion targetVersion);

        /// <summary>
        /// Checks if there's an active deferred update for a specific product and current version
        /// </summary>
        /// <param name="productName">Product name</param>
        /// <param name="currentVersion">Current version</param>
        /// <returns>True if there's an active deferred update</returns>
        Task<bool> HasActiveDeferredUpdateAsync(string productName, PartialVersion currentVersion);

        /// <summary>
        /// Checks if a specific product has a "NeverForProduct" preference
        /// </summary>
        /// <param name="productName">Product name to check</param>
        /// <returns>True if the product has a "NeverForProduct" preference</returns>
        Task<bool> HasNeverForProductPreferenceAsync(string productName);
    }
}
