/*
 * Reads and writes a single user settings row in the service's SQLite store through Entity
 * Framework Core, opening a new context for each call. GetSettingsAsync maps the first row to a
 * UserSettings, writes it back when MigrateSettings reports a change for the stored schema
 * version, then normalizes it; a missing row or any failure yields defaults. SaveSettingsAsync
 * normalizes, inserts or updates that row, commits, and only then raises SettingsChanged.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Logging;

using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Fournit l'accĂ¨s aux paramĂ¨tres utilisateur depuis la base SQLite du service.
/// </summary>
internal partial class UserSettingsProvider(
    ILogger<UserSettingsProvider> logger,
    ProductStorageDbContextFactory dbContextFactory) : IUserSettingsProvider
{
    private readonly ILogger<UserSettingsProvider> _logger = logger;
    /// <summary>
    /// Each call builds its own short-lived context, which the caller disposes through its using
    /// declaration.
    /// </summary>
    private readonly Func<ProductStorageDbContext> _dbContextFactory = () => dbContextFactory.CreateDbContext([]);

    public event EventHandler<UserSettings>? SettingsChanged;

    public async Task<UserSettings> GetSettingsAsync()
    {
        try
        {
            using var dbContext = _dbContextFactory();

            var entity = await dbContext.UserSettings.FirstOrDefaultAsync();
            // With no stored row, defaults are returned without inserting anything, so the table
            // stays empty until the first save.
            if (entity is null)
            {
                return new UserSettings();
            }

            var settings = MapToUserSettings(entity);

            if (MigrateSettings(settings, entity.SchemaVersion))
            {
                _logger.LogInformation(
                    "GtraitechCode prĂ©sent en settings mais ULS non encore notifiĂ© (`{Reported}` â†’ `{Code}`). Notification...",
                    entity.SchemaVersion,
                    CurrentSchemaVersion);
                UpdateEntity(entity, settings);
                await dbContext.SaveChangesAsync();
            }

            // This runs after the migrated values are written, so here only the returned object is
            // normalized.
            NormalizeSettings(settings);
            return settings;
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to retrieve user settings");
            // Errors are swallowed, so callers cannot tell a read failure from an empty store.
            return new UserSettings();
        }
    }

    public async Task SaveSettingsAsync(UserSettings settings)
    {
        if (settings is null)
        {
            throw new ArgumentNullException(nameof(settings));
        }

        try
        {
            // Normalizing before mapping keeps the stored row and the object passed to
            // SettingsChanged identical.
            NormalizeSettings(settings);
            using var dbContext = _dbContextFactory();

            var entity = await dbContext.UserSettings.FirstOrDefaultAsync();
            if (entity is null)
            {
                entity = MapToEntity(settings);
                dbContext.UserSettings.Add(entity);
                _logger.LogInformation("Creating new user settings");
            }
            else
            {
                UpdateEntity(entity, settings);
                _logger.LogInformation("Updating existing user settings");
            }

            await dbContext.SaveChangesAsync();

            // Handlers run synchronously, after the commit; an exception they throw is logged and
            // rethrown like a save failure.
            SettingsChanged?.Invoke(this, settings);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to save user settings");
            throw;
        }
    }
}
