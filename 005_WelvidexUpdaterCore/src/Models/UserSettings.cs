namespace Welvidex.Updater.Core.Models;

using Enums;

/// <summary>
/// Settings of the updater service that the user can change (stored by the service).
/// </summary>
internal class UserSettings
{
	public long? MaxDownloadBytesPerSecond { get; set; }
	public int PeriodicCheckInterval { get; set; }
	public int MinimumHoursBeforeRecheckPerProduct { get; set; }
	public int FailedDownloadRetryDelay { get; set; }
	public int ObsoleteOperationsCleanupDelay { get; set; }
	public int CleanupTimerInitialDelay { get; set; }
	public int CleanupTimerInterval { get; set; }
	public int LaterDeferDuration { get; set; }
	public ManualUpdatePolicyMode LastKnownPolicyMode { get; set; }
}
