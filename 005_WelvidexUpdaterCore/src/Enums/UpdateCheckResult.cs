namespace Welvidex.Updater.Core.Enums;

/// <summary>
/// The web API's verdict on an update check.
/// </summary>
internal enum UpdateCheckResult
{
	None,
	UpdateAvailable,
	NoUpdateSkipped,
	SkippedBuildTimeExecution
}
