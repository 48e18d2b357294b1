using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Mapping between the settings row and <see cref="UserSettings"/>, its schema migration and the defaults of
/// values never set.
/// </summary>
internal partial class UserSettingsProvider
{
    private const int CurrentSchemaVersion = 3;

    private const int DefaultPeriodicCheckIntervalMinutes = 60;
    private const int DefaultMinimumHoursBeforeRecheckPerProduct = 24;
    private const int DefaultFailedDownloadRetryDelayMinutes = 30;
    private const int DefaultObsoleteOperationsCleanupDelaySeconds = 300;
    private const int DefaultCleanupTimerInitialDelaySeconds = 60;
    private const int DefaultCleanupTimerIntervalMinutes = 60;
    private const int DefaultLaterDeferHours = 24;

    private static UserSettings MapToUserSettings(UserSettingsEntity entity) => entity.ToDomainModel();

    private static UserSettingsEntity MapToEntity(UserSettings settings) => UserSettingsEntity.FromDomainModel(settings);

    private static void UpdateEntity(UserSettingsEntity entity, UserSettings settings) => entity.UpdateFromSettings(settings);

    /// <summary>
    /// A row of an older schema lacks the values added since; they get their defaults and the row is rewritten.
    /// </summary>
    private static bool MigrateSettings(UserSettings settings, int schemaVersion)
    {
        if (schemaVersion >= CurrentSchemaVersion)
        {
            return false;
        }

        NormalizeSettings(settings);
        return true;
    }

    private static void NormalizeSettings(UserSettings settings)
    {
        if (settings.MaxDownloadBytesPerSecond <= 0)
        {
            settings.MaxDownloadBytesPerSecond = null;
        }

        settings.PeriodicCheckInterval = OrDefault(settings.PeriodicCheckInterval, DefaultPeriodicCheckIntervalMinutes);
        settings.MinimumHoursBeforeRecheckPerProduct = OrDefault(settings.MinimumHoursBeforeRecheckPerProduct, DefaultMinimumHoursBeforeRecheckPerProduct);
        settings.FailedDownloadRetryDelay = OrDefault(settings.FailedDownloadRetryDelay, DefaultFailedDownloadRetryDelayMinutes);
        settings.ObsoleteOperationsCleanupDelay = OrDefault(settings.ObsoleteOperationsCleanupDelay, DefaultObsoleteOperationsCleanupDelaySeconds);
        settings.CleanupTimerInitialDelay = OrDefault(settings.CleanupTimerInitialDelay, DefaultCleanupTimerInitialDelaySeconds);
        settings.CleanupTimerInterval = OrDefault(settings.CleanupTimerInterval, DefaultCleanupTimerIntervalMinutes);
        settings.LaterDeferDuration = OrDefault(settings.LaterDeferDuration, DefaultLaterDeferHours);
    }

    private static int OrDefault(int value, int defaultValue) => value > 0 ? value : defaultValue;
}
