/*
 * Holds a download's progress percentage, speed and optional seconds remaining as plain settable
 * values.
 */
namespace Welvidex.Updater.Core.Models;

internal class DetailedProgress
{
	public int ProgressPercentage { get; set; }
	public double DownloadSpeed { get; set; }
	public double? EstimatedTimeRemainingSeconds { get; set; }
}
