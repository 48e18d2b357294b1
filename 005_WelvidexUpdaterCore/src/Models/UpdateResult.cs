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
	public string? FilePath { get; set; }

	public static UpdateResult WithSuccess(string filePath) =>
		new() { Success = true, Status = UpdateStatus.Downloaded, FilePath = filePath };

	public static UpdateResult WithError(string message) =>
		new() { Success = false, Status = UpdateStatus.Failed, Message = message };

	public static UpdateResult WithPaused(string message) =>
		new() { Success = false, Status = UpdateStatus.Cancelled, Message = message };
}
