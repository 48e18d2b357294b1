/*
 * Runs a background thread that opens a registry subkey read-only, arms an asynchronous
 * RegNotifyChangeKeyValue request tied to an event, and raises ValueChanged whenever that event
 * fires. The thread waits on the change event and a shared stop signal together, so Dispose ends
 * it by setting the signal. A missing key, a failed notification request or any other exception
 * leads to a five-second pause before retrying, and that pause ends early if stop is signaled.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Watches a registry key for value changes using RegNotifyChangeKeyValue on a dedicated thread.
/// Fires ValueChanged when the monitored key's values change.
/// </summary>
[System.Runtime.Versioning.SupportedOSPlatform("windows")]
internal class RegistryKeyWatcher : IDisposable
{
    /// <summary>
    /// Asks for notification when a value in the key is added, deleted or changed, not when subkeys
    /// change.
    /// </summary>
    private const int REG_NOTIFY_CHANGE_LAST_SET = 0x00000004;
    private const int ERROR_SUCCESS = 0;

    private readonly RegistryKey _hive;
    private readonly string _subKeyPath;
    private readonly string _displayName;
    private readonly ILogger _logger;
    private readonly ManualResetEventSlim _stopSignal = new(false);
    private readonly Thread _watchThread;
    private bool _disposed;

    [DllImport("advapi32.dll", SetLastError = true)]
    private static extern int RegNotifyChangeKeyValue(
        nint hKey,
        [MarshalAs(UnmanagedType.Bool)] bool bWatchSubtree,
        int dwNotifyFilter,
        nint hEvent,
        [MarshalAs(UnmanagedType.Bool)] bool fAsynchronous);

    /// <summary>Fires when a registry value in the watched key changes.</summary>
    public event Action? ValueChanged;

    public RegistryKeyWatcher(RegistryKey hive, string subKeyPath, string displayName, ILogger logger)
    {
        _hive = hive;
        _subKeyPath = subKeyPath;
        _displayName = displayName;
        _logger = logger;

        // A background thread does not keep the process alive. Because it starts inside the
        // constructor, a change that happens before any handler subscribes is dropped, since the
        // invoke below does nothing with no subscribers.
        _watchThread = new Thread(WatchLoop)
        {
            IsBackground = true,
            Name = $"RegWatcher-{displayName}"
        };
        _watchThread.Start();
    }

    private void WatchLoop()
    {
        while (!_disposed && !_stopSignal.IsSet)
        {
            try
            {
                using var key = _hive.OpenSubKey(_subKeyPath, writable: false);
                if (key == null)
                {
                    // Key doesn't exist yet — wait and retry
                    if (_stopSignal.Wait(TimeSpan.FromSeconds(5)))
                        break;
                    continue;
                }

                // The raw handle is valid only while key is undisposed, which lasts until this
                // iteration ends; each pass reopens the key and arms a fresh one-shot
                // notification.
                nint hKey = key.Handle.DangerousGetHandle();
                using var changeEvent = new ManualResetEvent(false);
                nint eventHandle = changeEvent.SafeWaitHandle.DangerousGetHandle();

                // Request notification on next change
                int result = RegNotifyChangeKeyValue(
                    hKey,
                    false, // don't watch subtree
                    REG_NOTIFY_CHANGE_LAST_SET,
                    eventHandle,
                    true); // asynchronous

                if (result != ERROR_SUCCESS)
                {
                    _logger.LogWarning(Messages.MsgRegistryChangeNotifyFailed,
                        _displayName, result);
                    // Wait before retrying
                    if (_stopSignal.Wait(TimeSpan.FromSeconds(5)))
                        break;
                    continue;
                }

                // Block until a change occurs or stop is signaled
                int idx = WaitHandle.WaitAny(new WaitHandle[] { changeEvent, _stopSignal.WaitHandle });
                // WaitAny returns the index of the signaled handle, so 1 is the stop signal and 0
                // is a change, after which the loop re-arms.
                if (idx == 1) // stop signaled
                    break;

                // Change detected
                ValueChanged?.Invoke();
            }
            catch (ObjectDisposedException)
            {
                // Reached when Dispose has already disposed the stop signal while this thread
                // still uses it.
                break;
            }
            catch (Exception ex)
            {
                if (_disposed) break;
                _logger.LogError(ex, Messages.MsgRegistryKeyReadFailed,
                    _displayName, _subKeyPath);
                // Wait before retrying on errors
                if (_stopSignal.Wait(TimeSpan.FromSeconds(5)))
                    break;
            }
        }
    }

    public void Dispose()
    {
        if (_disposed) return;
        // The flag is set before the signal so the loop condition and the general catch both see
        // it.
        _disposed = true;
        _stopSignal.Set();
        // The wait is limited to two seconds, and the signal is disposed whether or not the thread
        // has exited by then.
        _watchThread.Join(TimeSpan.FromSeconds(2));
        _stopSignal.Dispose();
    }
}
