using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Registration;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Handles state transitions when manual update policy mode changes.
/// Determines what actions to take based on mode changes:
/// - FullyManaged → ViewOnly: Remove AutoStart, cancel downloads
/// - ViewOnly → FullyManaged: Restore AutoStart, trigger re-check
/// - Startup: Apply policy for the current mode
/// </summary>
internal class ManualUpdatePolicyTransitionHandler
{
    private readonly ILogger<ManualUpdatePolicyTransitionHandler> _logger;
    private readonly DownloadStateManager _downloadStateManager;
    private readonly IUpdateDownloadManager _downloadManager;
    private readonly ProductRegistryManager _registryManager;
    private readonly IAutoStartManager _autoStartManager;
    private Action<IEnumerable<Welvidex.Updater.Core.Models.ProductRegistration>>? _forceUpdateCheckCallback;

    public ManualUpdatePolicyTransitionHandler(
        ILogger<ManualUpdatePolicyTransitionHandler> logger,
        DownloadStateManager downloadStateManager,
        IUpdateDownloadManager downloadManager,
        ProductRegistryManager registryManager,
        IAutoStartManager autoStartManager)
    {
        _logger = logger;
        _downloadStateManager = downloadStateManager;
        _downloadManager = downloadManager;
        _registryManager = registryManager;
        _autoStartManager = autoStartManager;
    }

    /// <summary>
    /// Sets the callback to invoke when an update check must be forced.
    /// This callback triggers an immediate update check for products.
    /// </summary>
    internal void SetForceUpdateCheckCallback(Action<IEnumerable<Welvidex.Updater.Core.Models.ProductRegistration>> callback)
    {
        _forceUpdateCheckCallback = callback;
    }

    /// <summary>
    /// Applies policy on startup.
    /// - ViewOnly: remove AutoStart and cancel all downloads
    /// - FullyManaged: reset downloads that are not ready to install back to Notified
    /// </summary>
    internal async Task ApplyPolicyOnStartupAsync(ManualUpdatePolicyMode policy)
    {
        if (policy == ManualUpdatePolicyMode.Allowed)
        {
            return; // No special startup handling needed
        }

        _logger.LogInformation("Applying manual update policy on startup: {Policy}", policy);

        if (policy == ManualUpdatePolicyMode.ViewOnly)
        {
            _autoStartManager.RemoveAutoStart();
        }

        var allStates = await _downloadStateManager.GetAllDownloadStatesAsync();

        if (policy == ManualUpdatePolicyMode.ViewOnly)
        {
            foreach (var downloadState in allStates)
            {
                await _downloadManager.RemoveDownloadCompletelyAsync(downloadState);
            }
        }
        else if (policy == ManualUpdatePolicyMode.FullyManaged)
        {
            foreach (var state in allStates)
            {
                if (state.State == DownloadState.Verified)
                {
                    continue;
                }

                await _downloadManager.ConvertToAvailableUpdateAsync(state);
            }
        }
    }

    /// <summary>
    /// Handles policy mode change event.
    /// </summary>
    internal async Task HandlePolicyTransitionAsync(
        ManualUpdatePolicyMode previousMode,
        ManualUpdatePolicyMode newMode)
    {
        _logger.LogInformation(
            "Manual update policy transition: {Previous} → {New}",
            previousMode,
            newMode);

        try
        {
            // Case 1: Allowed → restricted (either ViewOnly or FullyManaged)
            if (previousMode == ManualUpdatePolicyMode.Allowed)
            {
                await OnPolicyEnabledAsync(newMode);
            }
            // Case 2: restricted → Allowed
            else if (newMode == ManualUpdatePolicyMode.Allowed)
            {
                await OnPolicyDisabledAsync(previousMode);
            }
            // Case 3: FullyManaged ↔ ViewOnly
            else if (previousMode == ManualUpdatePolicyMode.FullyManaged &&
                     newMode == ManualUpdatePolicyMode.ViewOnly)
            {
                await OnPolicyEscalatedAsync();
            }
            else if (previousMode == ManualUpdatePolicyMode.ViewOnly &&
                     newMode == ManualUpdatePolicyMode.FullyManaged)
            {
                await OnPolicyDeescalatedAsync();
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(
                ex,
                "Error handling manual update policy transition {Previous} → {New}",
                previousMode,
                newMode);
        }
    }

    /// <summary>
    /// Handles Allowed → ViewOnly or Allowed → FullyManaged transition.
    /// Stops active downloads, then resets (FullyManaged) or cancels (ViewOnly) every download state.
    /// </summary>
    private async Task OnPolicyEnabledAsync(
        ManualUpdatePolicyMode newMode)
    {
        var allStates = (await _downloadStateManager.GetAllDownloadStatesAsync()).ToList();

        await _downloadManager.CancelAllActiveDownloadsAsync();

        if (newMode == ManualUpdatePolicyMode.FullyManaged)
        {
            foreach (var state in allStates)
            {
                await _downloadManager.ConvertToAvailableUpdateAsync(state);
            }
        }
        else if (newMode == ManualUpdatePolicyMode.ViewOnly)
        {
            foreach (var state in allStates)
            {
                await _downloadManager.RemoveDownloadCompletelyAsync(state);
            }

            _autoStartManager.RemoveAutoStart();
        }
    }

    /// <summary>
    /// Handles ViewOnly → Allowed or FullyManaged → Allowed transition.
    /// Restores AutoStart, clears download states that are ready to install or whose file is missing,
    /// and forces an update check for the affected products.
    /// </summary>
    private async Task OnPolicyDisabledAsync(ManualUpdatePolicyMode previousMode)
    {
        _autoStartManager.EnsureAutoStart();

        var allStates = (await _downloadStateManager.GetAllDownloadStatesAsync()).ToList();
        var productsToRecheck = new List<string>();

        foreach (var state in allStates)
        {
            if (state.State == DownloadState.Verified ||
                string.IsNullOrWhiteSpace(state.FilePath) ||
                !File.Exists(state.FilePath))
            {
                await _downloadManager.CleanupDownloadsAsync(state.ProductName, state.CurrentVersion);
                productsToRecheck.Add(state.ProductName);
            }
        }

        // If transitioning from ViewOnly to Allowed, force immediate update check
        if (productsToRecheck.Count > 0 || previousMode == ManualUpdatePolicyMode.ViewOnly)
        {
            var productRegistrations = await _registryManager.GetRegisteredProductsAsync();
            var registrationsToRecheck = previousMode == ManualUpdatePolicyMode.ViewOnly
                ? productRegistrations  // All products in disabled mode
                : productRegistrations.Where(p => productsToRecheck.Contains(p.Name, StringComparer.OrdinalIgnoreCase));

            _forceUpdateCheckCallback?.Invoke(registrationsToRecheck);
        }
    }

    /// <summary>
    /// Handles FullyManaged → ViewOnly transition.
    /// Removes AutoStart, stops active downloads and cancels every download state.
    /// </summary>
    private async Task OnPolicyEscalatedAsync()
    {
        _autoStartManager.RemoveAutoStart();

        var downloadStates = (await _downloadStateManager.GetAllDownloadStatesAsync()).ToList();

        await _downloadManager.CancelAllActiveDownloadsAsync();

        foreach (var state in downloadStates)
        {
            await _downloadManager.RemoveDownloadCompletelyAsync(state);
        }
    }

    /// <summary>
    /// Handles ViewOnly → FullyManaged transition.
    /// Restores AutoStart and forces an immediate update check to trigger automatic downloads.
    /// </summary>
    private async Task OnPolicyDeescalatedAsync()
    {
        _autoStartManager.EnsureAutoStart();

        var productRegistrations = await _registryManager.GetRegisteredProductsAsync();
        _forceUpdateCheckCallback?.Invoke(productRegistrations);
    }
}
