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
    private async Task PerformServiceDiscoveryScanAsync( string productName )
    {
        try
        {
            _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 59979 ), productName );

            // Step 1: Get registered products via RegistryManager
            IEnumerable<ProductRegistration> registrations = await _registryManager.GetRegisteredProductsAsync();

            ProductRegistration? registration = registrations.FirstOrDefault( x => x.ProductName == productName );

            if (registration == null)
            {
                _logger.LogWarning( EmbeddedStringDecoder.DecodeString( "", 59886 ), productName );
                return;
            }

            // Step 3: Detect orphaned downloads
            bool isOrphaned = await _cleanupService.IsOrphanedAsync( registration );

            if (isOrphaned)
            {
                _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 57346 ), registration.RegistryKeyPath, registration.ProductName );

                await _cleanupService.CleanupOrphanedRegistryEntriesAsync();

                return;
            }

            // Step 4: Retrieve download state
            DownloadStateInfo? downloadState = await _downloadStateManager.GetDownloadStateInfoAsync(
                registration.RegistryKeyPath,
                registration.ProductName );

            if (downloadState == null || downloadState.DownloadState != DownloadState.ReadyToInstall)
            {
                _logger.LogWarning( EmbeddedStringDecoder.DecodeString( "", 60467 ), productName );
                return;
            }

            // Step 5: Check if update was previously skipped
            bool isSkipped = await _skipPreferenceManager.ShouldUpdateBeSkippedAsync(
                registration.RegistryKeyPath,
                registration.ProductName,
                downloadState.AvailableVersion );

            if (isSkipped)
            {
                _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 62117 ), registration.RegistryKeyPath );
                return;
            }

            if (_notificationService != null)
            {
                string title = string.Empty;
                StringTranslatorCs.SendStatusReport( EmbeddedStringDecoder.DecodeString( "", 58483 ), EmbeddedStringDecoder.DecodeString( "", 61477 ), 100L, ref title );
                title = string.Format( title, registration.DisplayName );

                string messageTemplate = string.Empty;
                StringTranslatorCs.SendStatusReport( EmbeddedStringDecoder.DecodeString( "", 60968 ), EmbeddedStringDecoder.DecodeString( "", 60946 ), 100L, ref messageTemplate );
                string message = string.Format( messageTemplate, downloadState.AvailableVersion.ToString( EmbeddedStringDecoder.DecodeString( "", 62058 ), null ), downloadState.AvailableVersion.Build, downloadState.Version.ToString( EmbeddedStringDecoder.DecodeString( "", 62058 ), null ), downloadState.Version.Build );

                _ = _notificationService.ShowNotificationAsync( title, message );
                _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 58077 ), registration.DisplayName, downloadState.Version, downloadState.AvailableVersion );
            }

            await UpdateTrayIconForAutoInstallAsync();
        }
        catch ( Exception ex )
        {
            _logger.LogError( ex, EmbeddedStringDecoder.DecodeString( "", 57929 ), productName );
        }
    }

    private async Task LoadAndApplyManualUpdatePolicyAsync( ManualUpdatePolicyMode mode )
    {
        try
        {
            UserSettings settings = await _userSettingsProvider.GetUserSettingsAsync();
            settings.ManualUpdatePolicyMode = mode;
            await _userSettingsProvider.SaveUserSettingsAsync( settings );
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

            foreach ( DownloadStateInfo state in downloadStates )
                if ( state.DownloadState == DownloadState.Downloading )
                    if ( !File.Exists( state.InstallerPath ) )
                    {
                        _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 62670 ), state.ProductName, state.Version );
                        await _downloadStateManager.ResetDownloadStateAsync( state.ProductName, state.Version );
                    }
                    else
                    {
                        string detail = $"{EmbeddedStringDecoder.DecodeString( "", 61458 )} : {state.ProductName} : {state.Version}";
                        UpdateTrayStatus( detail, new TrayIconOperation { ProductName = state.ProductName, Version = state.AvailableVersion, Status = TrayIconStatus.AutoInstall, Progress = 0 }, true );
                        _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 57922 ), state.ProductName, state.Version );
                    }
                else if ( state.DownloadState == DownloadState.FailedToDownload )
                {
                    string detail = $"{EmbeddedStringDecoder.DecodeString( "", 58271 )} : {state.ProductName} : {state.Version}";
                    UpdateTrayStatus( detail, new TrayIconOperation { ProductName = state.ProductName, Version = state.AvailableVersion, Status = TrayIconStatus.FailedToDownload, Progress = null }, true );
                    _logger.LogInformation( EmbeddedStringDecoder.DecodeString( "", 60700 ), state.ProductName, state.Version );
                }
            lock ( _operationsLock ) if ( _activeOperations.Count > 0 )
                StartChecker();
        }
        catch ( Exception ex )
        {
            _logger.LogError( ex, EmbeddedStringDecoder.DecodeString( "", 62490 ) );
        }
    }
}
