/*
 * Starts a hook executable and awaits its exit, returning the exit code, or null when no process
 * was started.
 */
using System.Diagnostics;
using Welvidex.Updater.Service.Interfaces;

namespace Welvidex.Updater.Service.Infrastructure;

/// <summary>
/// Invokes executables for pre-restart / post-restart hook scripts.
/// </summary>
internal class ProcessStarter : IProcessStarter
{
	/// <inheritdoc cref="IProcessStarter.StartAndWaitAsync" />
	public async Task<int?> StartAndWaitAsync(ProcessStartInfo startInfo, CancellationToken cancellationToken = default)
	{
		using Process? process = Process.Start(startInfo);

		if (process is null)
		{
			return null;
		}

		// Cancelling only abandons the wait by throwing; it does not kill the started process.
		await process.WaitForExitAsync(cancellationToken);
		return process.ExitCode;
	}
}
