/*
 * Handles a show-manager request by asking the tray icon service, if one was supplied, to open the
 * manager window, then returns a success response with the request's id. The non-generic interface
 * method casts the request and forwards it to the typed handler.
 */
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Service.Services.Requests;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Handles ShowManager requests.
/// </summary>
internal class ShowManagerHandler : IRequestHandler<ShowManagerRequest, ServiceResponse>
{
    private readonly ILogger<ShowManagerHandler> _logger;
    private readonly ITrayIconService? _trayIconService;

    public ShowManagerHandler(ILogger<ShowManagerHandler> logger, ITrayIconService? trayIconService = null)
    {
        _logger = logger;
        _trayIconService = trayIconService;
    }

    public Task<ServiceResponse> HandleAsync(ShowManagerRequest request)
    {
        _logger.LogInformation("RemoteProcedureCall_ShowManagerHandler.Start");
        
        // With no tray icon service injected, nothing opens, yet the response still reports
        // success.
        _trayIconService?.ShowManagerWindow();

        var message = new ServiceResponse();
        message.RequestId = request.RequestId;
        message.Success = true;
        message.Message = "RemoteProcedureCall_ShowManagerHandler.Success";
        return Task.FromResult(message);
    }

    /// <summary>
    /// A request of any other type makes this cast throw InvalidCastException.
    /// </summary>
    async Task<ServiceResponse> IRequestHandler.HandleAsync(ServiceRequest request) => await HandleAsync((ShowManagerRequest)request);
}
