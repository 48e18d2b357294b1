namespace Welvidex.Updater.Core.Models;

using Enums;

/// <summary>
/// Settings of the updater service that the user can change (stored by the service).
/// Units: check interval, retry delay and cleanup interval in minutes; cleanup delays in seconds; defer duration in hours.
/// </summary>
internal class UserSettings
{
	public long? MaxDownloadBytesPerSecond { get; set; }
	public int PeriodicCheckInterval { get; set; } = 60;
	public int MinimumHoursBeforeRecheckPerProduct { get; set; } = 24;
	public int FailedDownloadRetryDelay { get; set; } = 30;
	public int ObsoleteOperationsCleanupDelay { get; set; } = 300;
	public int CleanupTimerInitialDelay { get; set; } = 60;
	public int CleanupTimerInterval { get; set; } = 60;
	public int LaterDeferDuration { get; set; } = 24;
	public ManualUpdatePolicyMode LastKnownPolicyMode { get; set; }
}
