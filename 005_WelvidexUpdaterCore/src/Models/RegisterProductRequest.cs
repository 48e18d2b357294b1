namespace Welvidex.Updater.Core.Models;

using Attributes;
using Constants;

[RequestType(RequestTypes.RegisterProduct)]
internal class RegisterProductRequest : ServiceRequest
{
	public RegisterProductRequest(FullVersion clientVersion) : base(clientVersion)
	{
	}

	public override string RequestType => RequestTypes.RegisterProduct;
	public ProductRegistration? ProductInfo { get; set; }
	public bool Force { get; set; }
}
