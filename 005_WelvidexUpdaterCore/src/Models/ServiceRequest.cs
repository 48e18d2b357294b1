namespace Welvidex.Updater.Core.Models;

/// <summary>
/// Base of every request sent over the updater pipe; the concrete type carries a [RequestType] attribute.
/// </summary>
internal abstract class ServiceRequest
{
	protected ServiceRequest(FullVersion clientVersion)
	{
		this.ClientVersion = clientVersion;
	}

	public abstract string RequestType { get; }
	public FullVersion ClientVersion { get; }
	public string RequestId { get; set; } = Guid.NewGuid().ToString();
	public string ClientRequestSessionId { get; set; } = string.Empty;
}
