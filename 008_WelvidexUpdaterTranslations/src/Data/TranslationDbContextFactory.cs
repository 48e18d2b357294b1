/*
 * Two design-time factories build TranslationDbContext instances over SQLite, one for the core
 * database file and one for the web file, both located by TranslationDatabasePathProvider. Each
 * class builds its options once in a static field and hands that same options object to every
 * context it creates, so the path is resolved once per process per factory class. CreateDbContext
 * ignores its arguments.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Design;

namespace Welvidex.Updater.Translations.Data;

internal class CoreTranslationDbContextFactory : IDesignTimeDbContextFactory<TranslationDbContext>
{
    // Cached DbContextOptions - built once, reused for all instances
    private static readonly DbContextOptions<TranslationDbContext> CachedOptions = BuildOptions();

    private static DbContextOptions<TranslationDbContext> BuildOptions()
    {
        var optionsBuilder = new DbContextOptionsBuilder<TranslationDbContext>();
        ApplyOptions(optionsBuilder);
        return optionsBuilder.Options;
    }

    /// <summary>
    /// Can also configure an outside builder; it sets only the SQLite connection string, for
    /// example Data Source= followed by the base directory path and the core file name.
    /// </summary>
    internal static DbContextOptionsBuilder ApplyOptions(DbContextOptionsBuilder optionsBuilder)
    {
        var coreDatabasePath = TranslationDatabasePathProvider.GetCoreDatabasePath();
        var connectionString = $"Data Source={coreDatabasePath}";
        optionsBuilder.UseSqlite(connectionString);
        return optionsBuilder;
    }

    public TranslationDbContext CreateDbContext(string[] args)
    {
        return new TranslationDbContext(CachedOptions);
    }
}

internal class WebTranslationDbContextFactory : IDesignTimeDbContextFactory<TranslationDbContext>
{
    // Cached DbContextOptions - built once, reused for all instances
    private static readonly DbContextOptions<TranslationDbContext> CachedOptions = BuildOptions();

    private static DbContextOptions<TranslationDbContext> BuildOptions()
    {
        var optionsBuilder = new DbContextOptionsBuilder<TranslationDbContext>();
        ApplyOptions(optionsBuilder);
        return optionsBuilder.Options;
    }

    internal static DbContextOptionsBuilder ApplyOptions(DbContextOptionsBuilder optionsBuilder)
    {
        var webDatabasePath = TranslationDatabasePathProvider.GetWebDatabasePath();
        var connectionString = $"Data Source={webDatabasePath}";
        optionsBuilder.UseSqlite(connectionString);
        return optionsBuilder;
    }

    public TranslationDbContext CreateDbContext(string[] args)
    {
        return new TranslationDbContext(CachedOptions);
    }
}
