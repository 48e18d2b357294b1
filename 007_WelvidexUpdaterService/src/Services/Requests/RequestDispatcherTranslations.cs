using Welvidex.Updater.Translations;

namespace Welvidex.Updater.Service.Services.Requests;

/// <summary>
/// The request dispatcher's texts (log templates and error messages), each translated through the core database and
/// falling back to the English text given here.
/// </summary>
internal static class RequestDispatcherTranslations
{
    extension(ITranslator translator)
    {
        public string IndexingRequestHandlersTranslation => translator.Translate("Indexing request handlers");

        public string RegisteredHandlerForRequestTypeTranslation => translator.Translate("Registered handler for request type {RequestType}: {HandlerType}");

        public string NoHandlerFoundForRequestTypeTranslation => translator.Translate("No handler found for request type {RequestType}");

        public string HandlerRegistrationCompleteTranslation => translator.Translate("Handler registration complete: {Count} handlers");

        public string HandlerSuffixKeyTranslation => "Handler";

        public string DefaultLocalizedKeyTranslation => string.Empty;

        public string TypeDoesNotImplementRequiredInterfaceTranslation => translator.Translate("Type {HandlerType} does not implement IRequestHandler");

        public string HandlerTypeDoesNotImplementGenericRequestHandlerForRequestTypeTranslation =>
            translator.Translate("Handler type {HandlerType} does not implement IRequestHandler for request type {RequestType}");

        public string InvalidRequestFormatTranslation => translator.Translate("Invalid request format");

        public string MissingRequestTypeFieldTranslation => translator.Translate("The requestType field is missing");

        public string IncompatibleClientVersionTranslation => translator.Translate("Incompatible client version");

        public string UpgraderVersionTooOldTranslation => translator.Translate("The client version is missing or too old for this updater");

        public string ProcessingRequestTypeTranslation => translator.Translate("Processing request {RequestType} ({RequestId})");

        public string UnknownRequestTypeTranslation => translator.Translate("Unknown request type {RequestType}");

        public string HandlerNotFoundForRequestTranslation => translator.Translate("No handler found for the request");

        public string FailedToDeserializeRequestTranslation => translator.Translate("Failed to deserialize request {RequestType}");

        public string FailedToParseRequestDataTranslation => translator.Translate("Failed to parse the request data");

        public string InvalidRequestDataTranslation => translator.Translate("Invalid request data");

        public string DeserializedToNullTranslation => translator.Translate("The request data deserialized to nothing");

        public string HandlerNotRegisteredInDiTranslation => translator.Translate("Handler {HandlerType} is not registered");

        public string SystemErrorTranslation => translator.Translate("System error");

        public string HandlerNotAvailableForRequestTranslation => translator.Translate("No handler is available for the request");

        public string ErrorExecutingRequestHandlerTranslation => translator.Translate("Error executing request handler {HandlerType}");

        public string InternalServerErrorTranslation => translator.Translate("Internal server error");

        public string ErrorProcessingRequestTranslation => translator.Translate("Error processing the request");

        public string HandlerReturnedNullResponseTranslation => translator.Translate("Handler {HandlerType} returned no response");

        public string InternalProcessingErrorTranslation => translator.Translate("Internal processing error");

        public string HandlerReturnedNoResponseTranslation => translator.Translate("The handler returned no response");

        public string JsonParsingErrorTranslation => translator.Translate("JSON parsing error");

        public string UnexpectedErrorDispatchingRequestTranslation => translator.Translate("Unexpected error dispatching request {RequestType}");

        public string ErrorMessageWithContextTranslation(string message, string context) => $"{message}: {context}";

        public string ErrorMessageWithDetailsTranslation(string message, string details) => $"{message}: {details}";

        public string JsonProcessingErrorDetailedTranslation(string details) =>
            translator.ErrorMessageWithDetailsTranslation(translator.Translate("JSON processing error"), details);

        public string InternalServerErrorDetailedTranslation(string details) =>
            translator.ErrorMessageWithDetailsTranslation(translator.InternalServerErrorTranslation, details);
    }
}
