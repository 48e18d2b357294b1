/*
 * Keeps one copy of the application running per session through a mutex named after the app.
 * TryAcquire reports whether this process created it, while Release and Dispose both null the
 * field, so whichever runs later finds nothing to close.
 */
using Welvidex.Updater.Core.Config;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Infrastructure;

internal class SingleInstanceManager(ILogger<SingleInstanceManager> logger) : IDisposable
{
    /// <summary>
    /// The Local\ prefix scopes the mutex to the current Windows session, so copies in other
    /// sessions do not collide.
    /// </summary>
    private const string MutexNameFormat = @"Local\WelvidexUpdaterService_{0}";

    private readonly ILogger<SingleInstanceManager> _logger = logger;
    private Mutex? _mutex;
    private bool _disposed;

    /// <summary>
    /// Generates the mutex name for the current application using the executable name.
    /// </summary>
    public static string GetMutexName()
    {
        return string.Format(MutexNameFormat, ApplicationHelper.GetAppName());
    }

    /// <summary>
    /// Attempts to acquire the single-instance mutex for the current application.
    /// </summary>
    public bool TryAcquire()
    {
        try
        {
            var mutexName = GetMutexName();
            // Asking for initial ownership makes a newly created mutex owned by this thread at
            // once; if it already existed, createdNew is false but the handle is still kept.
            _mutex = new Mutex(true, mutexName, out var createdNew);

            if (!createdNew)
            {
                _logger.LogWarning("Another instance of {AppName} is already running", ApplicationHelper.GetAppName());
            }

            return createdNew;
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to acquire single-instance mutex");
            _mutex = null;
            return false;
        }
    }

    public void Release()
    {
        try
        {
            _mutex?.ReleaseMutex();
            _mutex?.Dispose();
            _mutex = null;
            _logger.LogInformation("Single-instance mutex released");
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to release single-instance mutex");
        }
    }

    public void Dispose()
    {
        if (_disposed)
        {
            return;
        }

        // Closes the handle without calling ReleaseMutex; the flag makes repeated calls do
        // nothing.
        _mutex?.Dispose();

        _mutex = null;
        _disposed = true;
    }
}
