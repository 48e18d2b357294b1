/*
 * Wraps a product storage provider and an auto-start manager in async methods that register,
 * re-version, unregister and look up products. Each synchronous provider or manager call runs
 * inside Task.Run. Lookups read every registration and filter in memory. Timestamp updates fetch
 * the matching registration, change one field and hand it to UpdateProductRegistrationAsync.
 * Register, re-version and unregister log and rethrow failures, reads fall back to an empty
 * result, and timestamp updates and auto-start removal only log.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Welvidex.Updater.Core;
using Welvidex.Updater.Core.Models;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services.Registration;

/// <summary>
///     Manages product registration with storage and auto-start functionality.
/// </summary>
internal partial class ProductRegistryManager
{
    private readonly IAutoStartManager _autoStartManager;
    private readonly ILogger<ProductRegistryManager> _logger;
    /// <summary>
    /// All registration reads and writes in this class go through this provider.
    /// </summary>
    private readonly Core.Interfaces.IProductStorageProvider _storageProvider;

    public ProductRegistryManager(
        ILogger<ProductRegistryManager> logger,
        Core.Interfaces.IProductStorageProvider storageProvider,
        IAutoStartManager autoStartManager)
    {
        _logger = logger;
        _storageProvider = storageProvider;
        _autoStartManager = autoStartManager;
    }

    public async Task RegisterProductAsync(ProductRegistration registration)
    {
        // Task.Run keeps the synchronous storage and auto-start calls off the caller's thread, and
        // an exception thrown inside faults the task so it surfaces at the await.
        await Task.Run(() =>
        {
            try
            {
                _logger.LogDebug("Registering product '{productName}", registration.Name);
                // Save to storage
                _storageProvider.Store(registration);
                // Store has returned by this point, so EnsureAutoStart below runs only after a
                // successful store, and a failed store leaves auto-start untouched.
                _logger.LogInformation("Product '{productName}' registered successfully",
                    registration.Name);
                // Ensure auto-start is configured
                _autoStartManager.EnsureAutoStart();
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Failed to register product '{productName}'", registration.Name);
                // A bare throw keeps the original stack trace and faults the awaited task, so
                // callers still see the failure.
                throw;
            }
        });
    }

    /// <summary>
    ///     Updates a registration to a new version.
    ///     Removes the old registration and persists the new one.
    /// </summary>
    public async Task UpdateRegistrationVersionAsync(string productName, PartialVersion oldVersion,
        ProductRegistration newRegistration)
    {
        await Task.Run(() =>
        {
            try
            {
                _logger.LogDebug("Updating registration for '{productName}' from {oldVersion} to {newRegistration}",
                    productName, oldVersion, newRegistration.Version);
                // The old version identifies the entry to replace, and auto-start is not touched
                // on this path.
                _storageProvider.UpdateVersion(productName, oldVersion, newRegistration);
                _logger.LogInformation("Updated registration for '{productName}'",
                    productName);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Failed to update registration for '{productName}' to version {version}", productName, oldVersion);
                throw;
            }
        });
    }

    public async Task UnregisterProductAsync(string productName, PartialVersion version)
    {
        await Task.Run(() =>
        {
            try
            {
                _logger.LogDebug("Unregistering product '{productName}' version {version}", productName, version);
                // Remove from storage
                _storageProvider.Remove(productName, version);
                _logger.LogInformation("Product '{productName}' unregistered successfully", 
                    productName, version);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Failed to unregister product '{productName}' version {version}", productName,
                    version);
                throw;
            }
        });
    }

    public async Task<IEnumerable<ProductRegistration>> GetRegisteredProductsAsync()
    {
        return await Task.Run(() =>
        {
            try
            {
                // Returns the provider's collection as-is, with no filtering or ordering applied
                // here.
                return _storageProvider.GetAll();
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Failed to get registered products.");
                // Any storage error becomes an empty collection, so callers cannot tell "nothing
                // registered" apart from a read failure.
                return [];
            }
        });
    }

    public async Task<ProductRegistration?> GetRegisteredProductAsync(string productName, PartialVersion version)
    {
        var prods = await GetRegisteredProductsAsync();
        // Name matching ignores case but version must compare equal, e.g. "App" 1.2 matches a
        // stored "app" 1.2 but not "app" 1.3; the first match wins if duplicates exist.
        return prods.FirstOrDefault(prod =>
            prod.Name.Equals(productName, StringComparison.OrdinalIgnoreCase) &&
            prod.Version.CompareTo(version) == 0);
    }
    
    public async Task UpdateLastCheckedAsync(string productName, PartialVersion version, DateTimeOffset lastChecked)
    {
        try
        {
            var reg = await GetRegisteredProductAsync(productName, version);
            // An unknown product or version is a silent no-op, and a failed read also lands here
            // because it yields an empty list.
            if (reg is null)
                return;
            
                // The registration from the lookup is changed in place and then handed on to be
                // persisted.
                reg.LastChecked = lastChecked;
                await UpdateProductRegistrationAsync(reg);
        }
        catch (Exception ex)
        {
            // Errors are logged and swallowed, so a failed timestamp write never faults the
            // caller's task.
            _logger.LogError(ex, "Failed to update registration of product '{productName}'", productName, version);
        }
    }
    
    public async Task UpdateLastFailedCheckAsync(string productName, PartialVersion version,
        DateTimeOffset lastFailedCheck)
    {
        try
        {
            var reg = await GetRegisteredProductAsync(productName, version);
            if (reg is null)
                return;
            // Only the failure timestamp changes; LastChecked keeps its stored value.
            reg.LastFailedCheck = lastFailedCheck;
            
            await UpdateProductRegistrationAsync(reg);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to update registration of product '{productName}'", productName, version);
        }
    }

    /// <summary>
    ///     Removes the service auto-start entry.
    /// </summary>
    public async Task RemoveServiceAutoStartAsync()
    {
        await Task.Run(() =>
        {
            try
            {
                // Unlike registration, a failure here is logged but not rethrown, so the returned
                // task completes normally.
                _autoStartManager.RemoveAutoStart();
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Failed to remove service auto-start.");
            }
        });
    }
}
