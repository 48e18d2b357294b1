namespace Welvidex.Updater.Core.Models;

using Enums;

/// <summary>
/// Outcome of a registration, download or installation step of the updater service.
/// </summary>
internal class UpdateResult
{
	public bool Success { get; set; }
	public string Message { get; set; } = string.Empty;
	public UpdateStatus Status { get; set; }
	public Exception? ErrorException { get; set; }
	public bool SelfUpdateInProgress { get; set; }
}
