using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Core.Interfaces
{
    /// <summary>
    /// Interface for tracking download progress across products
    /// </summary>
    internal interface IDownloadProgressTracker
    {
        /// <summary>
        /// Updates the download progress for a specific product
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current version being updated</param>
        /// <param name="progress">The progress percentage (0-100)</param>
        void UpdateProgress(string productName, PartialVersion currentVersion, int progress);

        /// <summary>
        /// Gets the current download progress for a specific product
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current version being updated</param>
        /// <returns>The progress percentage (0-100), or null if no progress is tracked</returns>
        int? GetProgress(string productName, PartialVersion currentVersion);

        /// <summary>
        /// Removes progress tracking for a specific product
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current version</param>
        void RemoveProgress(string productName, PartialVersion currentVersion);

        /// <summary>
        /// Clears all progress tracking
        /// </summary>
        void ClearAll();

        /// <summary>
        /// Updates detailed download progress for a specific product
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current version</param>
        /// <param name="progress">The detailed progress information</param>
        void UpdateDetailedProgress(string productName, PartialVersion currentVersion, DownloadProgress progress);

        /// <summary>
        /// Gets the detailed progress information for a specific product
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="currentVersion">The current version</param>
        /// <returns>The detailed progress information, or null if no progress is tracked</returns>
        DetailedProgress? GetDetailedProgress(string productName, PartialVersion currentVersion);
    }
}
