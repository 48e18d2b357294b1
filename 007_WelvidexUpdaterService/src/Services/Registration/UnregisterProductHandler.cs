/*
 * Checks an unregistration request, asks the registration service to remove the named product
 * version (optionally forced) and returns the service's success flag and message under the
 * request's id. The non-generic interface method casts a generic request to the typed one and
 * reuses that path. Only a null request is rejected up front, with a translated message and an
 * empty request id because there is no id to echo back. The product name and version are passed to
 * the service without being checked here.
 */
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Services.Requests;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;
using System.Threading.Tasks;

namespace Welvidex.Updater.Service.Services.Registration
{
    /// <summary>
    /// Handler for processing product unregistration requests from UIs
    /// </summary>
    internal class UnregisterProductHandler : IRequestHandler<UnregisterProductRequest, ServiceResponse>
    {
        private readonly ILogger<UnregisterProductHandler> _logger;
        private readonly ProductRegistrationService _registrationService;
        private ITranslator StringTranslatorCs { get; }

        /// <summary>
        /// Constructor
        /// </summary>
        public UnregisterProductHandler(ILogger<UnregisterProductHandler> logger, ITranslator translator, ProductRegistrationService registrationService)
        {
            _logger = logger;
            StringTranslatorCs = translator;
            _registrationService = registrationService;
        }

        /// <summary>
        /// Handle a UnregisterProductRequest
        /// </summary>
        public async Task<ServiceResponse> HandleAsync(UnregisterProductRequest request)
        {
            // Check request is not null 
            if (request == null)
            {
                string msg = string.Empty;
                // The translator fills msg through the ref argument. It is given both the English
                // and the French text and returns a single chosen message.
                StringTranslatorCs.StaticTranslateStringFromMdb("request parameter is null", "Le paramètre request est null", 100, ref msg);
                return new ServiceResponse
                {
                    RequestId = string.Empty,
                    Success = false,
                    Message = msg
                };
            }

            // Request unregister query
            var result = await _registrationService.UnregisterAsync(request.ProductName, request.Version, request.Force);
            return new ServiceResponse
            {
                RequestId = request.RequestId,
                Success = result.Success,
                Message = result.Message
            };
        }

        /// <summary>
        /// Handle a generic request
        /// </summary>
        async Task<ServiceResponse> IRequestHandler.HandleAsync(ServiceRequest request)
        {
            // A null request survives the cast and gets the failure response. A request of any
            // other type throws InvalidCastException.
            return await HandleAsync((UnregisterProductRequest)request);
        }
    }
}
