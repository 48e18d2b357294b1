/*
 * A service request announcing a self-update; it carries only the client's version, passed to the
 * base.
 */
namespace Welvidex.Updater.Core.Models;

using Attributes;

[RequestType("notify-self-update")]
internal class NotifySelfUpdateRequest : ServiceRequest
{
	public override string RequestType => Constants.RequestTypes.NotifySelfUpdate;
	public NotifySelfUpdateRequest(FullVersion clientVersion) : base(clientVersion)
	{
	}
}
