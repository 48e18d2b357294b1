/*
 * Maps the two entity types to the Automations and Languages tables, keyed by their integer id
 * columns, with global query filters so queries through these sets skip erased automation rows and
 * unavailable languages.
 */
using Welvidex.Updater.Translations.Data.Models;
using Microsoft.EntityFrameworkCore;

namespace Welvidex.Updater.Translations.Data;

internal class TranslationDbContext(DbContextOptions<TranslationDbContext> options) : DbContext(options)
{
    internal DbSet<StringEntity> Strings { get; set; } = null!;
    internal DbSet<LanguageEntity> Languages { get; set; } = null!;

    protected override void OnModelCreating(ModelBuilder modelBuilder)
    {
        // Configure table names
        modelBuilder.Entity<StringEntity>(entity =>
        {
            entity.ToTable("Automations");
            entity.HasKey(e => e.IdAutomation);
            // Any other value, null included, hides the row unless a query calls
            // IgnoreQueryFilters.
            entity.HasQueryFilter(e => e.Erased == "NOT_ERASED");
        });

        modelBuilder.Entity<LanguageEntity>(entity =>
        {
            entity.ToTable("Languages");
            entity.HasKey(e => e.IdLanguage);
            entity.HasQueryFilter(e => e.Available);
        });
    }
}
