namespace Welvidex.Updater.Core.Models;

/// <summary>
/// Answer of the updater service to a pipe request.
/// </summary>
internal class ServiceResponse
{
	public bool Success { get; set; }
	public string? Message { get; set; }
	public string? ErrorMessage { get; set; }
	public string RequestId { get; set; } = string.Empty;
	public string ClientRequestSessionId { get; set; } = string.Empty;

	public static ServiceResponse Empty() => new();
}
