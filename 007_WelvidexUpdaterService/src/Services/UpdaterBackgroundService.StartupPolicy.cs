using System;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Background service responsible for checking for product updates.
/// </summary>
internal partial class UpdaterBackgroundService : BackgroundService, IUpdaterService
{
    /// <summary>
    /// Applies the manual update policy at start-up: the transition from the mode applied at the last start,
    /// or the current mode's start-up handling when it has not changed; then remembers the mode.
    /// </summary>
    private async Task ApplyManualUpdatePolicyAtStartupAsync()
    {
        var initialPolicy = _policyProvider.GetCurrentPolicy();
        _lastKnownPolicy = initialPolicy;

        var previousPolicy = (await _userSettingsProvider.GetSettingsAsync()).LastKnownPolicyMode;
        if (previousPolicy != initialPolicy)
        {
            _logger.LogInformation("Policy changed from {OldPolicy} to {NewPolicy}", previousPolicy, initialPolicy);
            await _policyTransitionHandler.HandlePolicyTransitionAsync(previousPolicy, initialPolicy);
        }
        else
        {
            await _policyTransitionHandler.ApplyPolicyOnStartupAsync(initialPolicy);
        }

        await SaveLastKnownPolicyModeAsync(initialPolicy);
    }

#if UBS_DUPLICATE_MEMBER // OnPolicyChanged: the copy in UpdaterBackgroundService.cs is built (fullest); this one stays out of the build
    private async void OnPolicyChanged(object? sender, PolicyChangedEventArgs e)
    {
        try
        {
            var oldMode = e.OldMode;
            var newMode = e.NewMode;

            if (_installationManager.IsUserSessionActive)
            {
                _logger.LogInformation("Forcing policy refresh to verify state with OS (checking for user policies)...", oldMode, newMode);
                
                // Service must force refresh every time to ensure laggy/cancellable user policies are detected
                _policyProvider.InvalidateCache();
                await _installationManager.RefreshPoliciesAsync();
                
                // IMPORTANT: Capture the "true" new policy after the forced refresh
                newMode = _policyProvider.GetManualUpdatePolicyMode();
                _policyProvider.UpdateCachedMode(newMode);
                _logger.LogInformation("Policy validation complete. Final mode: {Mode}", newMode, oldMode);

                // If nothing actually changed after a forced refresh, don't trigger transition
                if (newMode == oldMode)
                {
                    _logger.LogInformation("Real policy change detected ({Old} == {New}). Skipping transition.");
                    return;
                }
            }

            // Use the refreshed policy for the rest of the logic
            _lastKnownPolicy = newMode;
                
            // Execute the transition logic with the CORRECT refreshed mode
            await _policyTransitionHandler.ExecuteTransitionAsync(oldMode, newMode);

            await ApplyPolicyModeAsync(newMode);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Error handling policy change {OldMode} -> {NewMode}", 
                e.OldMode,
                e.NewMode);
        }
    }
#endif
}
