/*
 * Creates design-time ProductStorageDbContext instances on SQLite at the path
 * ProductStorageDatabasePathProvider gives, building the options once at type initialization and
 * sharing them across every context it creates.
 */
namespace Welvidex.Updater.Service.Data;

using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Design;

internal class ProductStorageDbContextFactory : IDesignTimeDbContextFactory<ProductStorageDbContext>
{
	/// <summary>
	/// The database path is read once here, so later path changes don't reach new contexts.
	/// </summary>
	static private readonly DbContextOptions<ProductStorageDbContext> CachedOptions = BuildOptions();

	private static DbContextOptions<ProductStorageDbContext> BuildOptions()
	{
		var optionsBuilder = new DbContextOptionsBuilder<ProductStorageDbContext>();
		ApplyOptions( optionsBuilder );
		return optionsBuilder.Options;
	}

	internal static DbContextOptionsBuilder ApplyOptions( DbContextOptionsBuilder optionsBuilder )
	{
		var databasePath = ProductStorageDatabasePathProvider.GetDatabasePath();
		optionsBuilder.UseSqlite( $"Data Source={databasePath}" );
		return optionsBuilder;
	}

	/// <summary>
	/// The args parameter is ignored.
	/// </summary>
	public virtual ProductStorageDbContext CreateDbContext( string[] args )
	{
		return new ProductStorageDbContext( CachedOptions );
	}
}
