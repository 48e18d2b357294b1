/*
 * Handles a self-update notification request: it logs receipt, has the injected notifier trigger a
 * self-update check, and returns a successful response carrying the caller's request id. The
 * non-generic interface method lets a dispatcher that only holds a ServiceRequest reach this
 * handler by casting it to NotifySelfUpdateRequest.
 */
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Services.Requests;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

internal class NotifySelfUpdateHandler : IRequestHandler<NotifySelfUpdateRequest, ServiceResponse>, IRequestHandler
{
	private readonly ILogger<NotifySelfUpdateHandler> _logger;
	private readonly ISelfUpdateNotifier              _selfUpdateNotifier;

	public NotifySelfUpdateHandler(ILogger<NotifySelfUpdateHandler> logger, ISelfUpdateNotifier selfUpdateNotifier)
	{
		_logger             = logger;
		_selfUpdateNotifier = selfUpdateNotifier;
	}

	public Task<ServiceResponse> HandleAsync(NotifySelfUpdateRequest request)
	{
		_logger.LogInformation("NotifySelfUpdate request received");

		// Notify all connected clients that the service is going to update itself
		_selfUpdateNotifier.TriggerSelfUpdateCheck();

		ServiceResponse response = new ServiceResponse
		                           {
			                           RequestId = request.RequestId,
			                           Success   = true,
			                           Message   = "Self-update notification sent to all clients",
		                           };

		// The work is synchronous, so the response is wrapped in an already-completed task.
		return Task.FromResult(response);
	}

	/// <summary>
	/// A request of any other type makes the cast throw InvalidCastException rather than produce a
	/// failed response.
	/// </summary>
	async Task<ServiceResponse> IRequestHandler.HandleAsync(ServiceRequest request) =>
		await HandleAsync((NotifySelfUpdateRequest)request);
}
