/*
 * Handlers come in two layers: a non-generic one taking any ServiceRequest, and a generic one
 * adding a typed overload.
 */
namespace Welvidex.Updater.Service.Services.Requests;

using Core.Constants;
using Core.Models;
using Services.Downloads;
using Translations;
using Utilities;

interface IRequestHandler
{
    Task<ServiceResponse> HandleAsync(ServiceRequest request);
}

interface IRequestHandler<TRequest, TResponse> : IRequestHandler
    where TRequest : ServiceRequest
    where TResponse : ServiceResponse
{
    Task<TResponse> HandleAsync(TRequest request);
}
