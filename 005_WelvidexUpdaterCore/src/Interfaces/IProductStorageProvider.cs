using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Core.Interfaces
{
    /// <summary>
    /// Interface for persistent storage of product registrations
    /// </summary>
    internal interface IProductStorageProvider
    {
        /// <summary>
        /// Stores a product registration
        /// </summary>
        /// <param name="registration">The registration to store</param>
        void Store(ProductRegistration registration);

        /// <summary>
        /// Removes a product from storage
        /// </summary>
        /// <param name="productName">The name of the product to remove</param>
        /// <param name="version">The version of the product to remove</param>
        void Remove(string productName, PartialVersion version);

        /// <summary>
        /// Updates a product's version
        /// </summary>
        /// <param name="productName">The name of the product</param>
        /// <param name="oldVersion">The current version</param>
        /// <param name="newRegistration">The new registration with updated version</param>
        void UpdateVersion(string productName, PartialVersion oldVersion, ProductRegistration newRegistration);

        /// <summary>
        /// Gets all stored product registrations
        /// </summary>
        /// <returns>Enumerable of all stored registrations</returns>
        IEnumerable<ProductRegistration> GetAll();

        /// <summary>
        /// Gets all stored products asynchronously
        /// </summary>
        /// <returns>Task containing enumerable of all stored registrations</returns>
        Task<IEnumerable<ProductRegistration>> GetAllProductsAsync();

        /// <summary>
        /// Gets all stored download states asynchronously
        /// </summary>
        /// <returns>Task containing enumerable of all stored download states</returns>
        Task<IEnumerable<DownloadStateInfo>> GetAllDownloadStatesAsync();
    }
}
