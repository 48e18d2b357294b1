namespace Welvidex.Updater.Service.Interfaces;

using System.Diagnostics;

/// <summary>
/// Defines contract for process execution.
/// </summary>
interface IProcessStarter
{
    /// <summary>
    /// Starts a process with specified configuration and waits for its completion.
    /// </summary>
    Task<int?> StartAndWaitAsync(ProcessStartInfo startInfo, CancellationToken cancellationToken = default);
}
