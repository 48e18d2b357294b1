namespace Welvidex.Updater.Core.Models;

using Attributes;
using Constants;

[RequestType(RequestTypes.ShowManager)]
internal class ShowManagerRequest : ServiceRequest
{
	public ShowManagerRequest(FullVersion clientVersion) : base(clientVersion)
	{
	}

	public override string RequestType => RequestTypes.ShowManager;
}
