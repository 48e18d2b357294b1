namespace Welvidex.Updater.Service.Data;

using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using Welvidex.Updater.Core.Models;

/// <summary>
/// The updater's own database: registered products, download states, skip preferences and user settings.
/// Versions are stored as their "a.b.c[.d]" text.
/// </summary>
internal class ProductStorageDbContext(DbContextOptions<ProductStorageDbContext> options) : DbContext(options)
{
	public DbSet<ProductRegistrationEntity> Products { get; set; } = null!;

	public DbSet<DownloadStateEntity> DownloadStates { get; set; } = null!;

	public DbSet<UpdateSkipPreferenceEntity> UpdateSkipPreferences { get; set; } = null!;

	public DbSet<UserSettingsEntity> UserSettings { get; set; } = null!;

	protected override void ConfigureConventions( ModelConfigurationBuilder configurationBuilder )
	{
		configurationBuilder.Properties<FullVersion>().HaveConversion<FullVersionToStringConverter>();
		configurationBuilder.Properties<PartialVersion>().HaveConversion<PartialVersionToStringConverter>();
	}

	private sealed class FullVersionToStringConverter() : ValueConverter<FullVersion, string>(
		version => version.ToString( "F", null ),
		text => FullVersion.ParseFull( text ) );

	private sealed class PartialVersionToStringConverter() : ValueConverter<PartialVersion, string>(
		version => version.ToString( "P", null ),
		text => PartialVersion.Parse( text ) );
}
