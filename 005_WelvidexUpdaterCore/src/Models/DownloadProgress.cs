/*
 * Tracks a download's byte counts and speed, deriving the percentage done and the estimated time
 * left from them on each read.
 */
namespace Welvidex.Updater.Core.Models;

internal class DownloadProgress
{
	public long BytesReceived { get; set; }
	public long TotalBytesToReceive { get; set; }
	/// <summary>
	/// Integer division truncates: 50 of 200 bytes gives 25, and 1 of 3 gives 33; an unknown total
	/// of zero gives 0.
	/// </summary>
	public int ProgressPercentage => this.TotalBytesToReceive > 0
		? (int)((this.BytesReceived * 100) / this.TotalBytesToReceive)
		: 0;
	public double DownloadSpeed { get; set; }
	public double? EstimatedTimeRemainingSeconds
	{
		get
		{
			// No estimate is possible until the total, bytes received and speed are all positive.
			if (this.TotalBytesToReceive <= 0 || this.BytesReceived <= 0 || this.DownloadSpeed <= 0)
			{
				return null;
			}

			var remainingBytes = this.TotalBytesToReceive - this.BytesReceived;
			// Remaining bytes divided by speed: 1000 bytes left at 250 per second gives 4 seconds.
			return remainingBytes / this.DownloadSpeed;
		}
	}
}
