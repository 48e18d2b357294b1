/*
 * Handles the moment a product's downloaded update is ready, and brings stored download states in
 * line with what is on disk. NotifyUpdateReadyAsync goes through a chain of early returns: the
 * product must be registered, its registration must not be obsolete, its download must be Verified
 * and its update must not be skipped. Only then does it show a notification and refresh the tray
 * icon. ProcessReadyProductsAsync turns stored download states into tray operations, which are
 * kept in _activeOperations and guarded by _operationsLock. All three methods log exceptions
 * instead of rethrowing them.
 */
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

internal partial class UpdaterBackgroundService : BackgroundService, IUpdaterService
{
    private async Task NotifyUpdateReadyAsync( string productName )
    {
        try
        {
            _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 59979 ), productName );

            // Step 1: Get registered products via RegistryManager
            IEnumerable<ProductRegistration> registrations = await _registryManager.GetRegisteredProductsAsync();

            // Names are compared with ordinal string equality, so the match is case-sensitive. If
            // two registrations share a name, the first one wins.
            ProductRegistration? registration = registrations.FirstOrDefault( x => x.Name == productName );

            if (registration == null)
            {
                _logger.LogWarning( EmbeddedStringDecoder.DecodeString( "", 59886 ), productName );
                return;
            }

            // Step 3: Detect orphaned downloads
            bool isOrphaned = await _cleanupService.IsRegistrationObsoleteAsync( registration );

            // An obsolete registration starts a cleanup of every obsolete registration, not just
            // this one, and returns before the tray is refreshed.
            if (isOrphaned)
            {
                _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 57346 ), registration.AnchorFilePath, registration.Name );

                await _cleanupService.CleanupObsoleteRegistrationsAsync();

                return;
            }

            // Step 4: Retrieve download state
            DownloadStateInfo? downloadState = await _downloadStateManager.GetDownloadStateAsync(
                registration.Name,
                registration.Version );

            // A null state and every state other than Verified both stop here, so no notification
            // is shown and the tray is not refreshed.
            if (downloadState == null || downloadState.State != DownloadState.Verified)
            {
                _logger.LogWarning( EmbeddedStringDecoder.DecodeString( "", 60467 ), productName );
                return;
            }

            // Step 5: Check if update was previously skipped
            bool isSkipped = await _skipPreferenceManager.ShouldSkipUpdateAsync(
                registration.Name,
                registration.Version,
                downloadState.TargetVersion );

            // The skip check gets both the installed version and the download's target version.
            if (isSkipped)
            {
                _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 62117 ), registration.AnchorFilePath );
                return;
            }

            // The notification service is optional. When it is null, the method skips to the tray
            // refresh.
            if (_notificationService != null)
            {
                string title = string.Empty;
                // The title starts empty and is filled through the ref argument, then formatted
                // with the display name as its only argument.
                StringTranslatorCs.SendStatusReport( EmbeddedStringDecoder.DecodeString( "", 58483 ), EmbeddedStringDecoder.DecodeString( "", 61477 ), 100L, ref title );
                title = string.Format( title, registration.DisplayName );

                string messageTemplate = string.Empty;
                StringTranslatorCs.SendStatusReport( EmbeddedStringDecoder.DecodeString( "", 60968 ), EmbeddedStringDecoder.DecodeString( "", 60946 ), 100L, ref messageTemplate );
                // The template receives four arguments in order: target version text, target
                // build, current version text, current build.
                string message = string.Format( messageTemplate, downloadState.TargetVersion.ToString( EmbeddedStringDecoder.DecodeString( "", 62058 ), null ), downloadState.TargetVersion.Build, downloadState.CurrentVersion.ToString( EmbeddedStringDecoder.DecodeString( "", 62058 ), null ), downloadState.CurrentVersion.Build );

                // The task is discarded rather than awaited, so logging and the tray refresh go
                // ahead without waiting for the notification.
                _ = _notificationService.ShowNotificationAsync( title, message, NotificationType.Information );
                _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 58077 ), registration.DisplayName, downloadState.CurrentVersion, downloadState.TargetVersion );
            }

            // This line is reached whether or not a notification was shown.
            await UpdateTrayIconForVerifiedDownloadsAsync();
        }
        catch ( Exception ex )
        {
            _logger.LogError( ex, EmbeddedStringDecoder.DecodeString( "", 57929 ), productName );
        }
    }

    private async Task SaveLastKnownPolicyModeAsync( ManualUpdatePolicyMode mode )
    {
        try
        {
            // The whole settings object is read, changed in one field and written back.
            UserSettings settings = await _userSettingsProvider.GetSettingsAsync();
            settings.LastKnownPolicyMode = mode;
            await _userSettingsProvider.SaveSettingsAsync( settings );
        }
        catch ( Exception ex )
        {
            _logger.LogError( ex, EmbeddedStringDecoder.DecodeString( "", 63522 ) );
        }
    }

    private async Task ProcessReadyProductsAsync()
    {
        try
        {
            IEnumerable<DownloadStateInfo> downloadStates = await _downloadStateManager.GetAllDownloadStatesAsync();

            // The first else belongs to the inner File.Exists check and the second to the outer
            // Downloading check. States other than Downloading and Failed are left alone.
            foreach ( DownloadStateInfo state in downloadStates )
                if ( state.State == DownloadState.Downloading )
                    if ( !File.Exists( state.FilePath ) )
                    {
                        _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 62670 ), state.ProductName, state.CurrentVersion );
                        // A Downloading state whose file no longer exists is set back to Pending,
                        // keyed by product name and current version.
                        await _downloadStateManager.UpdateDownloadStateAsync( state.ProductName, state.CurrentVersion, DownloadState.Pending );
                    }
                    else
                    {
                        // The operation key joins a fixed prefix, the product name and the current
                        // version. The same download therefore builds the same key on every pass.
                        string detail = $"{EmbeddedStringDecoder.DecodeString( "", 61458 )} : {state.ProductName} : {state.CurrentVersion}";
                        AddOrUpdateOperation( detail, new TrayIconOperation { ProductName = state.ProductName, TargetVersion = state.TargetVersion, Status = TrayIconStatus.Installing, Progress = 0 }, true );
                        _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 57922 ), state.ProductName, state.CurrentVersion );
                    }
                else if ( state.State == DownloadState.Failed )
                {
                    string detail = $"{EmbeddedStringDecoder.DecodeString( "", 58271 )} : {state.ProductName} : {state.CurrentVersion}";
                    // Failed downloads use a different prefix than the one at 117, so their key
                    // never matches an Installing entry. Progress is null rather than 0.
                    AddOrUpdateOperation( detail, new TrayIconOperation { ProductName = state.ProductName, TargetVersion = state.TargetVersion, Status = TrayIconStatus.Idle, Progress = null }, true );
                    _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 60700 ), state.ProductName, state.CurrentVersion );
                }
            // The lock covers both the count check and the tray refresh. The refresh runs only
            // when at least one operation exists.
            lock ( _operationsLock ) if ( _activeOperations.Count > 0 )
                UpdateTrayIconWithOperations();
        }
        catch ( Exception ex )
        {
            _logger.LogError( ex, EmbeddedStringDecoder.DecodeString( "", 62490 ) );
        }
    }
}
