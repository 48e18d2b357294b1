/*
 * Checks a product registration request, passes its product info and force flag to the
 * registration service, and returns the service's success flag and message under the request's id.
 * A generic request that arrives through the non-generic interface method is cast to the typed
 * request and goes through the same path. If the request or its product info is missing, the
 * service is not called and a failed response with a translated message is returned instead.
 */
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Services.Requests;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;
using System.Threading.Tasks;

namespace Welvidex.Updater.Service.Services.Registration
{
    /// <summary>
    /// Handler for processing product registration requests from UIs
    /// </summary>
    internal class RegisterProductHandler : IRequestHandler<RegisterProductRequest, ServiceResponse>
    {
        private readonly ILogger<RegisterProductHandler> _logger;
        private readonly ProductRegistrationService _registrationService;
        private ITranslator StringTranslatorCs { get; }

        public RegisterProductHandler(
            ILogger<RegisterProductHandler> logger,
            ITranslator translator,
            ProductRegistrationService registrationService)
        {
            _logger = logger;
            StringTranslatorCs = translator;
            _registrationService = registrationService;
        }

        /// <summary>
        /// Handle a RegisterProductRequest
        /// </summary>
        public async Task<ServiceResponse> HandleAsync(RegisterProductRequest request)
        {
            string msg = string.Empty;
            if (request?.ProductInfo == null)
            {
                // msg starts empty and is filled in through the ref argument. The translator gets
                // both the English and the French text and writes the chosen wording back.
                StringTranslatorCs.StaticTranslateStringFromMdb("Product parameter is null", "Le paramètre Product est null", 100, ref msg);
                return new ServiceResponse
                {
                    RequestId = request?.RequestId ?? string.Empty,
                    Success = false,
                    Message = msg
                };
            }

            // Register product
            var result = await _registrationService.RegisterAsync(request.ProductInfo, request.Force);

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
            // A null request passes through the cast and reaches the null check, which returns a
            // failed response. A request of any other type throws InvalidCastException here.
            return await HandleAsync((RegisterProductRequest)request);
        }
    }
}
