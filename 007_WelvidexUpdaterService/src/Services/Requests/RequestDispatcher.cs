/*
 * Routes a JSON request string to a handler type that is found by reflection. On first
 * construction, a scan finds every concrete ServiceRequest subclass that carries
 * RequestTypeAttribute, looks up a handler class by name and checks its interfaces. The result is
 * stored in a static cache shared by all instances and keyed by the attribute's request-type
 * string. DispatchAsync reads the common envelope fields, checks the request type and client
 * version, and settles a session id. It then deserializes the full request, resolves the handler
 * from the service provider and awaits it. Failures along the way become a ServiceResponse with
 * Success false and a translated message rather than an exception.
 */
using Welvidex.Updater.Core.Attributes;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Translations;
using System.Collections.Concurrent;
using System.Reflection;
using System.Text.Json;

namespace Welvidex.Updater.Service.Services.Requests
{
    internal class RequestDispatcher
    {
        private readonly ILogger<RequestDispatcher> _logger;
        private readonly IServiceProvider _serviceProvider;
        /// <summary>
        /// Filled only inside EnsureInitialized and read by DispatchAsync. Because it uses indexer
        /// assignment, two request classes that declare the same request-type string leave only the
        /// later one registered.
        /// </summary>
        private static readonly ConcurrentDictionary<string, RequestHandlerMetadata> _handlerCache = new();
        /// <summary>
        /// The flag and the lock make the reflection scan run once per process, not once per
        /// instance.
        /// </summary>
        private static bool _initialized = false;
        private static readonly object _initLock = new();
        /// <summary>
        /// The same options are used for the envelope pass and the full pass, so property names
        /// match regardless of case in both.
        /// </summary>
        private static readonly JsonSerializerOptions _jsonOptions = new()
        {
            PropertyNameCaseInsensitive = true,
            PropertyNamingPolicy = JsonNamingPolicy.CamelCase,
        };

        /// <summary>
        /// Supplies log templates and response messages, and also the two pieces appended to
        /// handler names in FindHandlerForRequest.
        /// </summary>
        public ITranslator StringTranslatorCs { get; }

        public RequestDispatcher(ILogger<RequestDispatcher> logger, IServiceProvider serviceProvider, ITranslator translator)
        {
            _logger = logger;
            _serviceProvider = serviceProvider;
            StringTranslatorCs = translator;
            // Must follow the translator assignment, because the scan logs through
            // StringTranslatorCs and builds handler names from it.
            EnsureInitialized();
        }

        private void EnsureInitialized()
        {
            // Fast path: once the first instance has finished scanning, later constructors return
            // here without taking the lock.
            if (_initialized)
                return;

            lock (_initLock)
            {
                // Checked again inside the lock, because another thread may have completed the
                // scan while this one was waiting.
                if (_initialized)
                    return;

                _logger.LogInformation(StringTranslatorCs.IndexingRequestHandlersTranslation);

                // The scan covers the assembly that declares ServiceRequest. Subclasses without
                // RequestTypeAttribute are dropped here without any log entry.
                var discoveredTuples = typeof(ServiceRequest).Assembly
                    .GetTypes()
                    .Where(t => t.IsClass && !t.IsAbstract && t.IsSubclassOf(typeof(ServiceRequest)))
                    .Select(t => new
                    {
                        Type = t,
                        Attribute = t.GetCustomAttribute<RequestTypeAttribute>(),
                    })
                    .Where(x => x.Attribute != null)
                    .ToList();

                foreach (var discovered in discoveredTuples)
                {
                    var requestType = discovered.Attribute!.RequestType;
                    var metadata = FindHandlerForRequest(discovered.Type);
                    if (metadata != null)
                    {
                        _handlerCache[requestType] = metadata;
                        _logger.LogInformation(StringTranslatorCs.RegisteredHandlerForRequestTypeTranslation, requestType, metadata.HandlerType.Name);
                    }
                    else
                    {
                        // The request type stays out of the cache, so DispatchAsync later answers
                        // such requests as unknown.
                        _logger.LogWarning(StringTranslatorCs.NoHandlerFoundForRequestTypeTranslation, requestType);
                    }
                }

                // Set only after the loop, so the early returns are reached only after a full
                // scan.
                _initialized = true;
                _logger.LogInformation(StringTranslatorCs.HandlerRegistrationCompleteTranslation, _handlerCache.Count);
            }
        }

        /// <summary>
        /// Returns null when no handler qualifies. Only interface mismatches are logged here; a
        /// missing handler type is logged as a warning by the caller.
        /// </summary>
        private RequestHandlerMetadata? FindHandlerForRequest(Type requestType)
        {
            // Replace removes every occurrence, not just a suffix. For example, CheckUpdateRequest
            // becomes CheckUpdate and RequestStatusRequest becomes Status, each followed by the
            // two translator values.
            var handlerName = requestType.Name.Replace("Request", string.Empty) + StringTranslatorCs.HandlerSuffixKeyTranslation + StringTranslatorCs.DefaultLocalizedKeyTranslation;

            // The search is in the executing assembly and matches on the simple name only,
            // ignoring the namespace. If two types share the name, the first one returned by
            // GetTypes wins.
            var handlerType = Assembly.GetExecutingAssembly()
                .GetTypes()
                .FirstOrDefault(t => t.Name == handlerName && !t.IsAbstract && !t.IsInterface);

            if (handlerType == null)
                return null;

            // The non-generic interface is required because DispatchAsync calls HandleAsync
            // through IRequestHandler.
            if (typeof(IRequestHandler).IsAssignableFrom(handlerType) == false)
            {
                _logger.LogError(StringTranslatorCs.TypeDoesNotImplementRequiredInterfaceTranslation, handlerType.Name);
                return null;
            }

            // The first generic argument must equal the request type exactly, so a handler written
            // for a base request class does not match.
            var implementedInterface = handlerType.GetInterfaces()
                .FirstOrDefault(i => i.IsGenericType &&
                               i.GetGenericTypeDefinition() == typeof(IRequestHandler<,>) &&
                               i.GetGenericArguments()[0] == requestType);

            if (implementedInterface == null)
            {
                _logger.LogError(StringTranslatorCs.HandlerTypeDoesNotImplementGenericRequestHandlerForRequestTypeTranslation, handlerType.Name, requestType.Name);
                return null;
            }

            // The second generic argument of IRequestHandler<,> is the handler's response type.
            var responseType = implementedInterface.GetGenericArguments()[1];

            var metadata = new RequestHandlerMetadata();
            metadata.RequestType = requestType;
            metadata.HandlerType = handlerType;
            metadata.ResponseType = responseType;

            return metadata;
        }

        public async Task<ServiceResponse> DispatchAsync(string requestJson)
        {
            // Starts empty, so a failure before the id is settled returns a response with an empty
            // session id.
            var currentClientRequestSessionId = string.Empty;
            string? requestType = null;

            try
            {
                // This first pass reads only the common fields. A malformed payload throws
                // JsonException here, which is caught by the outer handler.
                var baseRequest = JsonSerializer.Deserialize<BaseRequest>(requestJson, _jsonOptions);

                // This also catches a payload that is the JSON literal null, since baseRequest is
                // then null.
                if (string.IsNullOrEmpty(baseRequest?.RequestType))
                {
                    var notFoundMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.InvalidRequestFormatTranslation, StringTranslatorCs.MissingRequestTypeFieldTranslation, 100, out notFoundMessage);
                    var response = ServiceResponse.Empty();
                    response.Success = false;
                    response.ErrorMessage = notFoundMessage;
                    return response;
                }

                // Rejects a missing version, FullVersion.Empty, or a version whose IsCompatible
                // returns false. No session id is attached to this response.
                if (baseRequest?.ClientVersion == null || baseRequest.ClientVersion ==
                    FullVersion.Empty || !baseRequest.ClientVersion.IsCompatible())
                {
                    var notFoundMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.IncompatibleClientVersionTranslation, StringTranslatorCs.UpgraderVersionTooOldTranslation, 100, out notFoundMessage);
                    var response = ServiceResponse.Empty();
                    response.Success = false;
                    response.ErrorMessage = notFoundMessage;
                    return response;
                }

                requestType = baseRequest.RequestType;
                // The client's id is kept only if it parses as a GUID, and it is kept as the
                // original text. For example, "abc" is replaced by a new GUID, while a braced GUID
                // string is kept with its braces.
                if (baseRequest.RequestId != null && Guid.TryParse(baseRequest.RequestId, out var guid))
                {
                    currentClientRequestSessionId = baseRequest.RequestId;
                }
                else
                {
                    guid = Guid.NewGuid();
                    currentClientRequestSessionId = guid.ToString();
                }
                _logger.LogInformation(StringTranslatorCs.ProcessingRequestTypeTranslation, requestType, currentClientRequestSessionId);

                // Lookup uses the dictionary's default string comparer, which is case-sensitive,
                // so "checkupdate" does not find "CheckUpdate".
                if (!_handlerCache.TryGetValue(requestType, out var metadata))
                {
                    _logger.LogWarning(StringTranslatorCs.UnknownRequestTypeTranslation, requestType);
                    var notFoundMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.UnknownRequestTypeTranslation, StringTranslatorCs.HandlerNotFoundForRequestTranslation, 100, out notFoundMessage);

                    var response = ServiceResponse.Empty();
                    response.ClientRequestSessionId = currentClientRequestSessionId;
                    response.Success = false;
                    response.ErrorMessage = StringTranslatorCs.ErrorMessageWithContextTranslation(notFoundMessage, requestType);
                    return response;
                }

                ServiceRequest? request;

                try
                {
                    // This second pass reads the same JSON into the concrete type recorded in the
                    // metadata. Its JsonException is caught locally so the reply carries the
                    // parse-failure message and the session id.
                    request = JsonSerializer.Deserialize(requestJson, metadata.RequestType, _jsonOptions) as ServiceRequest;
                }
                catch (JsonException ex)
                {
                    _logger.LogError(ex, StringTranslatorCs.FailedToDeserializeRequestTranslation, requestType);
                    var deserializeErrorMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.InvalidRequestFormatTranslation, StringTranslatorCs.FailedToParseRequestDataTranslation, 100, out deserializeErrorMessage);

                    var response = ServiceResponse.Empty();
                    response.ClientRequestSessionId = currentClientRequestSessionId;
                    response.Success = false;
                    response.ErrorMessage = StringTranslatorCs.ErrorMessageWithDetailsTranslation(deserializeErrorMessage, ex.Message);
                    return response;
                }

                // A null from the deserializer or from the cast is reported as invalid data
                // instead of being passed to the handler.
                if (request == null)
                {
                    var nullMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.InvalidRequestDataTranslation, StringTranslatorCs.DeserializedToNullTranslation, 100, out nullMessage);

                    var response = ServiceResponse.Empty();
                    response.ClientRequestSessionId = currentClientRequestSessionId;
                    response.Success = false;
                    response.ErrorMessage = nullMessage;
                    return response;
                }

                // The handler is resolved on every call, by its concrete type. Handlers therefore
                // need DI registration under that type, or GetService returns null and this branch
                // runs.
                var handler = _serviceProvider.GetService(metadata.HandlerType) as IRequestHandler;
                if (handler == null)
                {
                    _logger.LogError(StringTranslatorCs.HandlerNotRegisteredInDiTranslation, metadata.HandlerType.Name);
                    var handlerMissingMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.SystemErrorTranslation, StringTranslatorCs.HandlerNotAvailableForRequestTranslation, 100, out handlerMissingMessage);

                    var response = ServiceResponse.Empty();
                    response.ClientRequestSessionId = currentClientRequestSessionId;
                    response.Success = false;
                    response.ErrorMessage = StringTranslatorCs.ErrorMessageWithContextTranslation(handlerMissingMessage, requestType);
                    return response;
                }

                ServiceResponse? serviceResponse;
                try
                {
                    // ConfigureAwait(false) lets the rest of the method continue without the
                    // captured context. Any exception from the handler is reported with its
                    // message rather than rethrown.
                    serviceResponse = await handler.HandleAsync(request).ConfigureAwait(false);
                }
                catch (Exception ex)
                {
                    _logger.LogError(ex, StringTranslatorCs.ErrorExecutingRequestHandlerTranslation, metadata.HandlerType.Name);
                    var handlerErrorMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.InternalServerErrorTranslation, StringTranslatorCs.ErrorProcessingRequestTranslation, 100, out handlerErrorMessage);

                    var response = ServiceResponse.Empty();
                    response.ClientRequestSessionId = currentClientRequestSessionId;
                    response.Success = false;
                    response.ErrorMessage = StringTranslatorCs.ErrorMessageWithDetailsTranslation(handlerErrorMessage, ex.Message);
                    return response;
                }

                if (serviceResponse == null)
                {
                    _logger.LogError(StringTranslatorCs.HandlerReturnedNullResponseTranslation, metadata.HandlerType.Name);
                    var handlerNullMessage = string.Empty;
                    StringTranslatorCs.TryTranslate(StringTranslatorCs.InternalProcessingErrorTranslation, StringTranslatorCs.HandlerReturnedNoResponseTranslation, 100, out handlerNullMessage);

                    var response = ServiceResponse.Empty();
                    response.ClientRequestSessionId = currentClientRequestSessionId;
                    response.Success = false;
                    response.ErrorMessage = handlerNullMessage;
                    return response;
                }

                // A session id the handler has already set is kept; only an empty one is filled
                // in.
                if (string.IsNullOrEmpty(serviceResponse.ClientRequestSessionId))
                {
                    serviceResponse.ClientRequestSessionId = currentClientRequestSessionId;
                }

                return serviceResponse;
            }
            catch (JsonException ex)
            {
                _logger.LogError(ex, StringTranslatorCs.JsonParsingErrorTranslation);

                var response = ServiceResponse.Empty();
                response.ClientRequestSessionId = currentClientRequestSessionId;
                response.Success = false;
                response.ErrorMessage = StringTranslatorCs.JsonProcessingErrorDetailedTranslation(ex.Message);
                return response;
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, StringTranslatorCs.UnexpectedErrorDispatchingRequestTranslation, requestType ?? StringTranslatorCs.DefaultLocalizedKeyTranslation);

                var response = ServiceResponse.Empty();
                response.ClientRequestSessionId = currentClientRequestSessionId;
                response.Success = false;
                response.ErrorMessage = StringTranslatorCs.InternalServerErrorDetailedTranslation(ex.Message);
                return response;
            }
        }

        /// <summary>
        /// A private envelope type used only for the first deserialization pass. Its single
        /// constructor binds the JSON fields requestType, requestId and clientVersion, and a null
        /// version is replaced by FullVersion.Empty before reaching the base constructor.
        /// </summary>
        private sealed class BaseRequest : ServiceRequest
        {
            public override string RequestType { get; } = string.Empty;

            public BaseRequest(string requestType, string requestId, FullVersion clientVersion) : base(clientVersion ?? FullVersion.Empty)
            {
                RequestType = requestType;
                // Both the session id and RequestId take the same incoming value.
                ClientRequestSessionId = requestId;
                RequestId = requestId;
            }
        }

        /// <summary>
        /// Holds the three types found by FindHandlerForRequest. All three are set before the
        /// metadata is cached, which is why the null! initializers are only placeholders.
        /// </summary>
        private class RequestHandlerMetadata
        {
            public Type RequestType { get; set; } = null!;
            public Type HandlerType { get; set; } = null!;
            public Type ResponseType { get; set; } = null!;
        }
    }
}
