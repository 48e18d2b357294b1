namespace Welvidex.Updater.Core.Models;

using Attributes;
using Constants;

[RequestType(RequestTypes.UnregisterProduct)]
internal class UnregisterProductRequest : ServiceRequest
{
	public UnregisterProductRequest(FullVersion clientVersion) : base(clientVersion)
	{
	}

	public override string RequestType => RequestTypes.UnregisterProduct;
	public string ProductName { get; set; } = string.Empty;
	public PartialVersion Version { get; set; } = PartialVersion.Empty;
	public bool Force { get; set; }
}
