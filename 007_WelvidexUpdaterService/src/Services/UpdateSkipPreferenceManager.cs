using System.Diagnostics.CodeAnalysis;

using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Logging;

using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Service.Data;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Service for managing update skip preferences stored in the database
/// Handles persistence, expiration, and retrieval of user skip preferences for automatic updates only
/// </summary>
internal class UpdateSkipPreferenceManager(
    ILogger<UpdateSkipPreferenceManager> logger,
    ProductStorageDbContextFactory dbContextFactory
) : IUpdateSkipPreferenceManager
{
    private readonly Func<ProductStorageDbContext> _dbContextFactory = () => dbContextFactory.CreateDbContext([]);

    /// <summary>
    /// Saves or updates a skip preference in the database
    /// </summary>
    /// <param name="preference">The skip preference to save</param>
    public async Task SaveSkipPreferenceAsync(UpdateSkipPreference preference)
    {
        try
        {
            using var dbContext = _dbContextFactory();

            // Check if a preference already exists for this product + current version + target version + skip type combination
            var existingPreference = await dbContext.UpdateSkipPreferences
                .FirstOrDefaultAsync(e =>
                    e.ProductName == preference.ProductName &&
                    e.CurrentVersion == preference.CurrentVersion &&
                    e.TargetVersion == preference.TargetVersion &&
                    e.SkipType == preference.SkipType);

            if (existingPreference != null)
            {
                // Update existing preference
                existingPreference.DeferUntil = preference.DeferUntil;
                existingPreference.CreatedAt = preference.CreatedAt;
            }
            else
            {
                // Create new preference
                var newEntity = UpdateSkipPreferenceEntity.FromDomainModel(preference);
                dbContext.UpdateSkipPreferences.Add(newEntity);
            }

            await dbContext.SaveChangesAsync();
            logger.LogInformation("Successfully saved skip preference for {ProductName} version {CurrentVersion}, type {SkipType}",
                preference.ProductName, preference.CurrentVersion, preference.SkipType);
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to save skip preference for {ProductName}, current version {CurrentVersion}",
                preference.ProductName, preference.CurrentVersion);
            throw;
        }
    }

    /// <summary>
    /// Retrieves a specific skip preference
    /// </summary>
    /// <param name="productName">Name of the product</param>
    /// <param name="currentVersion">Current installed version</param>
    /// <param name="targetVersion">Target version that was skipped</param>
    /// <returns>The skip preference or null if not found</returns>
    public async Task<UpdateSkipPreference?> GetSkipPreferenceAsync(string productName, PartialVersion currentVersion, FullVersion targetVersion)
    {
        try
        {
            using var dbContext = _dbContextFactory();

            // A "never update" preference applies to the product regardless of its versions
            var neverEntity = await dbContext.UpdateSkipPreferences
                .FirstOrDefaultAsync(e =>
                    e.ProductName == productName &&
                    e.SkipType == SkipType.NeverForProduct);

            if (neverEntity != null)
            {
                return neverEntity.ToDomainModel();
            }

            var entity = await dbContext.UpdateSkipPreferences
                .FirstOrDefaultAsync(e =>
                    e.ProductName == productName &&
                    e.CurrentVersion == currentVersion &&
                    e.TargetVersion == targetVersion &&
                    (e.SkipType == SkipType.SkipBuild || e.SkipType == SkipType.DeferUntilTime));

            return entity?.ToDomainModel();
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to retrieve skip preference for {ProductName}, current version {CurrentVersion}",
                productName, currentVersion);
            return null;
        }
    }

    /// <summary>
    /// Gets all skip preferences for a specific product
    /// </summary>
    /// <param name="productName">Name of the product</param>
    /// <returns>Collection of skip preferences for the product</returns>
    public async Task<IEnumerable<UpdateSkipPreference>> GetAllPreferencesForProductAsync(string productName)
    {
        try
        {
            using var dbContext = _dbContextFactory();

            var entities = await dbContext.UpdateSkipPreferences
                .Where(e => e.ProductName == productName)
                .ToListAsync();

            return entities.Select(e => e.ToDomainModel()).ToList();
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to retrieve skip preferences for product {ProductName}", productName);
            return [];
        }
    }

    /// <summary>
    /// Gets all skip preferences from the database
    /// </summary>
    public async Task<IEnumerable<UpdateSkipPreference>> GetAllPreferencesAsync()
    {
        try
        {
            using var dbContext = _dbContextFactory();

            var entities = await dbContext.UpdateSkipPreferences
                .AsNoTracking()
                .ToListAsync();

            return entities.Select(e => e.ToDomainModel()).ToList();
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to retrieve all skip preferences");
            return [];
        }
    }

    /// <summary>
    /// Removes a specific skip preference
    /// </summary>
    /// <param name="productName">Name of the product</param>
    /// <param name="currentVersion">Current version when skip was created</param>
    /// <param name="targetVersion">Target version that was skipped</param>
    /// <param name="skipType">The type of skip preference to remove</param>
    public async Task RemoveSkipPreferenceAsync(string productName, PartialVersion currentVersion, FullVersion targetVersion, SkipType skipType)
    {
        try
        {
            using var dbContext = _dbContextFactory();

            var entity = await dbContext.UpdateSkipPreferences
                .FirstOrDefaultAsync(e =>
                    e.ProductName == productName &&
                    e.CurrentVersion == currentVersion &&
                    e.TargetVersion == targetVersion &&
                    e.SkipType == skipType);

            if (entity != null)
            {
                dbContext.UpdateSkipPreferences.Remove(entity);
                await dbContext.SaveChangesAsync();

                logger.LogInformation("Removed skip preference for {ProductName}, version {CurrentVersion}, type {SkipType}",
                    productName, currentVersion, skipType);
            }
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to remove skip preference for {ProductName}, version {CurrentVersion}",
                productName, currentVersion);
        }
    }

    /// <summary>
    /// Removes all skip preferences for a specific product and current version
    /// Useful when a update has successfully completed and we want to clean up obsolete preferences
    /// </summary>
    /// <param name="productName">Name of the product</param>
    /// <param name="version">Current version to clean up preferences for</param>
    public async Task RemoveAllPreferencesForProductAsync(string productName, PartialVersion version)
    {
        try
        {
            using var dbContext = _dbContextFactory();

            var entities = await dbContext.UpdateSkipPreferences
                .Where(e => e.ProductName == productName && e.CurrentVersion == version)
                .ToListAsync();

            if (entities.Any())
            {
                dbContext.UpdateSkipPreferences.RemoveRange(entities);
                await dbContext.SaveChangesAsync();

                logger.LogInformation("Removed {Count} skip preferences for {ProductName} version {CurrentVersion}",
                    entities.Count, productName, version);
            }
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to remove skip preferences for {ProductName} version {Version}",
                productName, version);
        }
    }

    /// <summary>
    /// Cleans up expired deferred preferences and preferences for products no longer registered
    /// </summary>
    /// <param name="registeredProducts">Currently registered products to validate against</param>
    public async Task CleanupObsoletePreferencesAsync(IEnumerable<ProductRegistration> registeredProducts)
    {
        try
        {
            using var dbContext = _dbContextFactory();
            var now = DateTimeOffset.UtcNow;

            // Get all registered product name+current version combinations for quick lookup
            var registeredCombinations = registeredProducts
                .Select(p => $"{p.Name}_{p.Version:P}")
                .ToHashSet();

            var allPreferences = await dbContext.UpdateSkipPreferences.ToListAsync();
            var toRemove = new List<UpdateSkipPreferenceEntity>();

            foreach (var preference in allPreferences)
            {
                bool shouldRemove = false;

                // Remove expired deferred preferences
                if (preference.SkipType == SkipType.DeferUntilTime &&
                    preference.DeferUntil.HasValue && preference.DeferUntil.Value <= now)
                {
                    shouldRemove = true;
                    logger.LogDebug("Marking expired deferred preference for removal: {ProductName} version {CurrentVersion}",
                        preference.ProductName, preference.CurrentVersion);
                }

                // Remove version and deferred preferences where the product+current version combination
                // is no longer registered
                if (preference.SkipType != SkipType.NeverForProduct)
                {
                    var productKey = $"{preference.ProductName}_{preference.CurrentVersion}";
                    if (!registeredCombinations.Contains(productKey))
                    {
                        shouldRemove = true;
                        logger.LogDebug("Marking version skip preference for removal (product version no longer outdated): {ProductName}, version: {CurrentVersion}",
                            preference.ProductName, preference.CurrentVersion);
                    }
                }

                // Remove Never preferences for products no longer registered at all
                if (preference.SkipType == SkipType.NeverForProduct)
                {
                    var productExists = registeredProducts.Any(p => p.Name == preference.ProductName);
                    if (!productExists)
                    {
                        shouldRemove = true;
                        logger.LogDebug("Marking never preference for removal (product not installed): {ProductName}",
                            preference.ProductName);
                    }
                }

                if (shouldRemove)
                {
                    toRemove.Add(preference);
                }
            }

            if (toRemove.Any())
            {
                dbContext.UpdateSkipPreferences.RemoveRange(toRemove);
                await dbContext.SaveChangesAsync();

                logger.LogInformation("Cleaned up {Count} obsolete skip preferences", toRemove.Count);
            }
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to cleanup obsolete skip preferences");
        }
    }

    /// <summary>
    /// Checks if any skip preferences exist that would prevent an automatic update
    /// </summary>
    /// <param name="productName">Name of the product</param>
    /// <param name="currentVersion">Current version</param>
    /// <param name="targetVersion">Target version</param>
    /// <returns>True if automatic update should be skipped</returns>
    public async Task<bool> ShouldSkipUpdateAsync(string productName, PartialVersion currentVersion, FullVersion targetVersion)
    {
        var preference = await GetSkipPreferenceAsync(productName, currentVersion, targetVersion);

        if (preference == null)
        {
            return false;
        }

        // Respect the skip preference from when the product version was installed
        switch (preference.SkipType)
        {
            case SkipType.NeverForProduct:
                logger.LogDebug("Product {ProductName} is set to never update", productName);
                return true;

            case SkipType.SkipBuild:
                logger.LogDebug("Version {Version} of product {ProductName} is set to be skipped", targetVersion, productName);
                return true;

            case SkipType.DeferUntilTime:
                if (preference.DeferUntil.HasValue && DateTimeOffset.UtcNow < preference.DeferUntil.Value)
                {
                    logger.LogDebug("Product {ProductName} deferred until {DeferredUntil}",
                        productName, preference.DeferUntil.Value);
                    return true;
                }
                else
                {
                    // Defer has expired, remove the preference
                    await RemoveSkipPreferenceAsync(productName, currentVersion, targetVersion, SkipType.DeferUntilTime);
                    return false;
                }
        }

        return false;
    }

    /// <summary>
    /// Checks if a deferred skip preference is active for this product version
    /// </summary>
    public async Task<bool> HasActiveDeferredUpdateAsync(string productName, PartialVersion currentVersion)
    {
        try
        {
            var preferences = await GetAllPreferencesForProductAsync(productName);

            return preferences
                .Where(p => p.CurrentVersion.CompareTo(currentVersion) == 0
                    && p.SkipType == SkipType.DeferUntilTime
                    && p.DeferUntil.HasValue
                    && p.DeferUntil.Value > DateTimeOffset.UtcNow)
                .Any();
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to check active deferred update for {ProductName}",
                productName);
            return false;
        }
    }

    /// <summary>
    /// Checks if a "Don't update automatically" skip preference exists for the product (any version)
    /// </summary>
    public async Task<bool> HasNeverForProductPreferenceAsync(string productName)
    {
        try
        {
            using var dbContext = _dbContextFactory();

            return await dbContext.UpdateSkipPreferences
                .AnyAsync(e => e.ProductName == productName && e.SkipType == SkipType.NeverForProduct);
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Failed to check never-for-product preference for {ProductName}", productName);
            return false;
        }
    }
}
