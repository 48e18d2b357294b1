/*
 * Stores product registrations in a SQLite database through Entity Framework Core, and each
 * operation opens and disposes its own context from a factory lambda. The constructor makes sure
 * the schema exists before any call can run, and construction fails if that step throws. Store
 * inserts or updates by matching name and version in the query. UpdateVersion and Remove load
 * every row with the product name and compare versions in memory with CompareTo. The three write
 * methods log and rethrow errors, while the three read methods log and return an empty list, so
 * their callers cannot tell a failure from an empty store.
 */
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// SQLite implementation of product storage and provider.
/// </summary>
internal class SqliteProductStorageProvider : IProductStorageProvider, IDisposable
{
    private readonly ILogger<SqliteProductStorageProvider> _logger;
    /// <summary>
    /// Created once per provider, and every context comes from its CreateDbContext called with an
    /// empty argument array.
    /// </summary>
    private readonly ProductStorageDbContextFactory _productStorageDbContextFactory = new();
    /// <summary>
    /// Each call yields a new context that the caller owns and must dispose, which every call site
    /// here does with a using declaration.
    /// </summary>
    private readonly Func<ProductStorageDbContext> _dbContextFactory;
    private bool _disposed;

    /// <summary>
    /// Initializes a new instance of the <see cref="SqliteProductStorageProvider"/> class.
    /// </summary>
    public SqliteProductStorageProvider(ILogger<SqliteProductStorageProvider> logger)
    {
        _logger = logger;
        _dbContextFactory = () => _productStorageDbContextFactory.CreateDbContext([]);

        // Runs after the factory lambda is assigned, because InitializeDatabase calls it; if
        // initialization fails the exception escapes the constructor, so no instance exists
        // without a database.
        InitializeDatabase();
    }

    /// <summary>
    /// Initializes the database by ensuring it's created.
    /// </summary>
    private void InitializeDatabase()
    {
        try
        {
            using var context = _dbContextFactory();
            // EnsureCreated creates the database and its tables when they are absent and does
            // nothing when the database already exists; it does not apply migrations.
            context.Database.EnsureCreated();
            _logger.LogInformation("SQLite product storage database initialized successfully");
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to initialize SQLite product storage database");
            // Wraps the original error so callers see one exception type for a failed startup
            // while the cause stays in InnerException.
            throw new InvalidOperationException("Failed to initialize product storage database", ex);
        }
    }

    /// <inheritdoc />
    public void Store(ProductRegistration registration)
    {
        if (registration == null)
        {
            throw new ArgumentNullException(nameof(registration));
        }

        try
        {
            // Name and version equality is part of the query here, so the match happens in the
            // database; if several rows matched, only the first is updated.
            using var context = _dbContextFactory();

            // Check if product already exists
            var existing = context.Products.FirstOrDefault(p =>
                p.Name == registration.Name && p.Version == registration.Version);

            if (existing != null)
            {
                // Update existing product
                existing.UpdateFromDomainModel(registration);
                _logger.LogInformation("Updated existing product {ProductName} {Version} in storage",
                    registration.Name, registration.Version);
            }
            else
            {
                // Add new product
                var entity = ProductRegistrationEntity.FromDomainModel(registration);
                context.Products.Add(entity);
                _logger.LogInformation("Stored new product {ProductName} {Version} in storage",
                    registration.Name, registration.Version);
            }

            // A single SaveChanges covers both branches, writing either the update or the insert
            // in one call.
            context.SaveChanges();
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to store product {ProductName} {Version}",
                registration.Name, registration.Version);
            // A bare throw keeps the original stack trace after logging.
            throw;
        }
    }

    /// <inheritdoc />
    public void UpdateVersion(string productName, PartialVersion oldVersion, ProductRegistration newRegistration)
    {
        if (string.IsNullOrEmpty(productName))
        {
            throw new ArgumentException("Product name cannot be null or empty", nameof(productName));
        }

        if (oldVersion == null)
        {
            throw new ArgumentNullException(nameof(oldVersion));
        }

        if (newRegistration == null)
        {
            throw new ArgumentNullException(nameof(newRegistration));
        }

        try
        {
            // The name filter runs in the database, and AsEnumerable moves the version comparison
            // into memory. For example, if "App" is stored at 1.0 and 2.0, both rows are loaded
            // and only those comparing equal to oldVersion remain.
            using var context = _dbContextFactory();

            // Find existing product with the old version
            var products = context.Products
                .Where(p => p.Name == productName)
                .AsEnumerable()
                .Where(r => r.Version.CompareTo(oldVersion) == 0)
                .ToList();

            if (products.Count > 0)
            {
                // Update the first matching product with new version data
                products[0].UpdateFromDomainModel(newRegistration);
                context.SaveChanges();
                _logger.LogInformation("Updated product {ProductName} from version {OldVersion} to {NewVersion} in storage",
                    productName, oldVersion, newRegistration.Version);
            }
            else
            {
                // A missing product is not treated as an error: it logs a warning and returns
                // without throwing.
                _logger.LogWarning("Could not find product {ProductName} with version {OldVersion} to update",
                    productName, oldVersion);
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to update product {ProductName} from version {OldVersion}",
                productName, oldVersion);
            throw;
        }
    }

    /// <inheritdoc />
    public void Remove(string productName, PartialVersion version)
    {
        if (string.IsNullOrEmpty(productName))
        {
            throw new ArgumentException("Product name cannot be null or empty", nameof(productName));
        }

        if (version == null)
        {
            throw new ArgumentNullException(nameof(version));
        }

        try
        {
            using var context = _dbContextFactory();

            // Find products matching both name and version
            var products = context.Products
                .Where(p => p.Name == productName)
                .AsEnumerable()
                .Where(r => r.Version.CompareTo(version) == 0)
                .ToList();

            if (products.Count > 0)
            {
                // Unlike UpdateVersion, this deletes every matching row, and the logged count
                // reports how many were removed.
                context.Products.RemoveRange(products);
                context.SaveChanges();
                _logger.LogInformation("Removed {Count} product(s) {ProductName} {Version} from storage",
                    products.Count, productName, version);
            }
            else
            {
                _logger.LogInformation("Product {ProductName} {Version} not found in storage",
                    productName, version);
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to remove product {ProductName} {Version}",
                productName, version);
            throw;
        }
    }

    /// <inheritdoc />
    public IEnumerable<ProductRegistration> GetAll()
    {
        try
        {
            using var context = _dbContextFactory();
            return context.Products
                .AsNoTracking()
                .ToList()
                .Select(e => e.ToDomainModel())
                .ToList();
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to get all products from storage");
            // Returns an empty list on failure, so callers get no exception and cannot tell a
            // failure from an empty store.
            return [];
        }
    }

    /// <summary>
    /// Gets all product registrations asynchronously.
    /// </summary>
    /// <returns>All stored product registrations.</returns>
    public async Task<IEnumerable<ProductRegistration>> GetAllProductsAsync()
    {
        try
        {
            using var context = _dbContextFactory();
            var entities = await context.Products
                .AsNoTracking()
                .ToListAsync();
            return entities.Select(e => e.ToDomainModel()).ToList();
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to get all products from storage");
            return [];
        }
    }

    /// <inheritdoc />
    public async Task<IEnumerable<DownloadStateInfo>> GetAllDownloadStatesAsync()
    {
        try
        {
            using var context = _dbContextFactory();
            var entities = await context.DownloadStates
                .AsNoTracking()
                .ToListAsync();
            return entities.Select(e => e.ToDomainModel()).ToList();
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to get all download states from storage");
            return [];
        }
    }

    /// <summary>
    /// Disposes the provider and cleans up resources.
    /// </summary>
    public void Dispose()
    {
        // Contexts are disposed within each call, so the provider holds no open context and
        // disposal only sets the flag.
        if (!_disposed)
        {
            _disposed = true;
        }
    }
}
