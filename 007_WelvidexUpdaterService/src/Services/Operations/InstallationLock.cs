namespace Welvidex.Updater.Service.Services.Operations;

/// <summary>
/// The one installation that may run at a time in this service. Acquired before an installer starts; released when it
/// ends; cleared once the installed product has had time to register its new version.
/// </summary>
internal sealed class InstallationLock
{
    private readonly SemaphoreSlim _semaphore = new(1, 1);
    private string? _holder;

    public static InstallationLock Instance { get; } = new();

    public bool IsHeld => _holder is not null;

    public string? Holder => _holder;

    public async Task<bool> TryAcquireAsync(string holder, TimeSpan timeout)
    {
        if (!await _semaphore.WaitAsync(timeout).ConfigureAwait(false))
        {
            return false;
        }

        _holder = holder;
        return true;
    }

    public Task ReleaseAsync()
    {
        if (_semaphore.CurrentCount == 0)
        {
            _semaphore.Release();
        }

        return Task.CompletedTask;
    }

    public Task ClearAsync()
    {
        _holder = null;
        return Task.CompletedTask;
    }
}
