/*
 * Works out the effective manual-update policy from one registry value under the same subkey in
 * HKLM and HKCU, caches it, and raises PolicyChanged when a watched change alters it. The
 * constructor reads the policy once and then attaches one watcher per hive, and either watcher's
 * notification re-reads both hives. Callers can pause notifications and, on resume, supply the
 * policy to cache, so later changes are judged against that supplied value. The second provider
 * returns ViewOnly for every query and never raises its event.
 */
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using System.Runtime.Versioning;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Reads and caches the manual update GPO/registry policy,
/// and watches for changes.
/// </summary>
[SupportedOSPlatform("windows")]
internal class ManualUpdatePolicyProvider : IManualUpdatePolicyProvider
{
    private readonly ILogger<ManualUpdatePolicyProvider> _logger;
    private readonly RegistryKeyWatcher _hklmWatcher;
    private readonly RegistryKeyWatcher _hkcuWatcher;
    /// <summary>
    /// Last effective policy; GetCurrentPolicy returns it without touching the registry, and
    /// OnRegistryChanged compares each fresh read against it.
    /// </summary>
    private ManualUpdatePolicyMode _cachedPolicy;
    /// <summary>
    /// While true, watcher notifications are ignored entirely; PauseWatching sets it and
    /// ResumeWatching clears it.
    /// </summary>
    private bool _paused;
    private bool _disposed;

    public event EventHandler<PolicyChangedEventArgs>? PolicyChanged;

    public ManualUpdatePolicyProvider(ILogger<ManualUpdatePolicyProvider> logger)
    {
        _logger = logger;
        // The cache is filled before the watchers exist, so the first notification already has a
        // baseline to compare against.
        _cachedPolicy = ReadPolicyFromRegistry();
        _logger.LogInformation("Initial manual update policy: {Policy}", _cachedPolicy);

        _hklmWatcher = new RegistryKeyWatcher(
            Microsoft.Win32.Registry.LocalMachine,
            UpdaterConstants.REGISTRY_KEY_PATH,
            UpdaterConstants.REGISTRY_DISABLE_MANUAL_UPDATES_VALUE,
            logger);

        _hkcuWatcher = new RegistryKeyWatcher(
            Microsoft.Win32.Registry.CurrentUser,
            UpdaterConstants.REGISTRY_KEY_PATH,
            UpdaterConstants.REGISTRY_DISABLE_MANUAL_UPDATES_VALUE,
            logger);

        _hklmWatcher.ValueChanged += OnRegistryChanged;
        _hkcuWatcher.ValueChanged += OnRegistryChanged;
    }

    public ManualUpdatePolicyMode GetCurrentPolicy()
    {
        return _cachedPolicy;
    }

    /// <summary>
    /// Bypasses the cache and reads both hives afresh, leaving the cache and the event untouched.
    /// </summary>
    public ManualUpdatePolicyMode ReadCurrentPolicyFromRegistry()
    {
        return ReadPolicyFromRegistry();
    }

    /// <summary>
    /// Pauses registry watching.
    /// </summary>
    public void PauseWatching()
    {
        _paused = true;
        _logger.LogDebug("Registry watching paused");
    }

    /// <summary>
    /// Resumes registry watching and updates the cached policy value.
    /// </summary>
    public void ResumeWatching(ManualUpdatePolicyMode currentPolicy)
    {
        // The caller's value replaces the cache instead of a fresh read, so a later notification
        // raises PolicyChanged only if the registry then differs from it.
        _cachedPolicy = currentPolicy;
        _paused = false;
        _logger.LogDebug("Registry watching resumed, current policy: {Policy}", currentPolicy);
    }

    private void OnRegistryChanged()
    {
        // Both watchers share this handler, and it re-reads both hives whichever one fired.
        if (_paused)
        {
            return;
        }

        var newPolicy = ReadPolicyFromRegistry();
        // A result equal to the cache, such as the same value written again, raises no event.
        if (newPolicy != _cachedPolicy)
        {
            var oldPolicy = _cachedPolicy;
            _cachedPolicy = newPolicy;
            _logger.LogInformation("Manual update policy changed from {OldPolicy} to {NewPolicy}", oldPolicy, newPolicy);
            PolicyChanged?.Invoke(this, new PolicyChangedEventArgs(oldPolicy, newPolicy));
        }
    }

    private ManualUpdatePolicyMode ReadPolicyFromRegistry()
    {
        var localMachineValue = ReadRegistryValue(Microsoft.Win32.Registry.LocalMachine);
        var currentUserValue = ReadRegistryValue(Microsoft.Win32.Registry.CurrentUser);
        // The lower, stricter value wins, a missing hive falls back to the other hive's value, and
        // both missing gives 0. For example, HKLM 2 and HKCU 1 give Min(2,1)=1, FullyManaged,
        // while HKLM absent and HKCU 2 give Min(2,2)=2, Allowed.
        var effectiveValue = Math.Min(
            localMachineValue ?? currentUserValue.GetValueOrDefault(),
            currentUserValue ?? localMachineValue.GetValueOrDefault());
        // Negative values reach the last arm and map to ViewOnly.
        return effectiveValue switch
        {
            0 => ManualUpdatePolicyMode.ViewOnly,
            1 => ManualUpdatePolicyMode.FullyManaged,
            >= 2 => ManualUpdatePolicyMode.Allowed,
            _ => ManualUpdatePolicyMode.ViewOnly
        };
    }

    private int? ReadRegistryValue(RegistryKey hive)
    {
        try
        {
            using var key = hive.OpenSubKey(UpdaterConstants.REGISTRY_KEY_PATH);
            if (key == null) return null;

            var value = key.GetValue(UpdaterConstants.REGISTRY_DISABLE_MANUAL_UPDATES_VALUE);
            if (value == null) return null;

            // A string value such as "1" is parsed, and anything unparseable counts as absent.
            return value is int i ? i : int.TryParse(value.ToString(), out var parsed) ? parsed : null;
        }
        catch (Exception ex)
        {
            // Read failures are logged and treated as an absent value, so the policy read does not
            // throw.
            _logger.LogWarning(ex, "Error reading registry value from {Hive}", hive.Name);
            return null;
        }
    }

    public void Dispose()
    {
        // Repeat calls return early, so each watcher is disposed only once.
        if (_disposed) return;
        _disposed = true;
        _hklmWatcher.Dispose();
        _hkcuWatcher.Dispose();
    }
}

/// <summary>
/// No-op policy provider for non-Windows platforms.
/// Always returns ViewOnly (blocked) - manual updates are not available.
/// </summary>
internal class NoOpManualUpdatePolicyProvider : IManualUpdatePolicyProvider
{
    public event EventHandler<PolicyChangedEventArgs>? PolicyChanged
    {
        // Handlers are discarded, so subscribers are never notified.
        add { }
        remove { }
    }

    public ManualUpdatePolicyMode GetCurrentPolicy()
    {
        return ManualUpdatePolicyMode.ViewOnly;
    }

    public ManualUpdatePolicyMode ReadCurrentPolicyFromRegistry()
    {
        return ManualUpdatePolicyMode.ViewOnly;
    }

    public void PauseWatching()
    {
    }

    public void ResumeWatching(ManualUpdatePolicyMode currentPolicy)
    {
    }

    public void Dispose()
    {
    }
}
