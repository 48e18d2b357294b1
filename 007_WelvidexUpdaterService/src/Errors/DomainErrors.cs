using Welvidex.Updater.Core.Results;
using Welvidex.Updater.Translations;

namespace Welvidex.Updater.Service.Errors;

/// <summary>
/// Domain errors.
/// </summary>
internal static class DomainErrors
{
    // ========================================================================
    // API ERRORS - Everything related to interaction with API
    // ========================================================================

    /// <summary>
    /// Api errors.
    /// </summary>
    internal static class Api
    {
        /// <summary>
        /// Empty response.
        /// </summary>
        /// <param name="productName">Product name.</param>
        /// <param name="stringTranslator">String translator.</param>
        /// <returns>Error.</returns>
        internal static Error EmptyResponse(string productName, ITranslator stringTranslator)
        {
            return new Error(
                "API_EMPTY_RESPONSE",
                stringTranslator.Translate("checkFailedEmptyResponseText", productName),
                null);
        }

        /// <summary>
        /// Deserialization failed.
        /// </summary>
        /// <param name="productName">Product name.</param>
        /// <param name="stringTranslator">String translator.</param>
        /// <returns>Error.</returns>
        internal static Error DeserializationFailed(string productName, ITranslator stringTranslator)
        {
            return new Error(
                "API_DESERIALIZATION_FAILED",
                stringTranslator.Translate("checkFailedDeserializationText", productName),
                null);
        }

        /// <summary>
        /// Invalid JSON response.
        /// </summary>
        /// <param name="productName">Product name.</param>
        /// <param name="stringTranslator">String translator.</param>
        /// <returns>Error.</returns>
        internal static Error InvalidJsonResponse(string productName, ITranslator stringTranslator)
        {
            return new Error(
                "API_INVALID_JSON",
                stringTranslator.Translate("checkFailedInvalidJsonText", productName),
                null);
        }

        /// <summary>
        /// Request failed.
        /// </summary>
        /// <param name="statusCode">Status code.</param>
        /// <param name="stringTranslator">String translator.</param>
        /// <returns>Error.</returns>
        internal static Error RequestFailed(int statusCode, ITranslator stringTranslator)
        {
            return new Error(
                "API_REQUEST_FAILED",
                stringTranslator.Translate("checkFailedRequestFailedText", statusCode),
                null);
        }

        /// <summary>
        /// Network error.
        /// </summary>
        /// <param name="errorMessage">Error message.</param>
        /// <param name="stringTranslator">String translator.</param>
        /// <returns>Error.</returns>
        internal static Error NetworkError(string errorMessage, ITranslator stringTranslator)
        {
            return new Error(
                "API_NETWORK_ERROR",
                stringTranslator.Translate("checkFailedNetworkErrorText", errorMessage),
                null);
        }

        /// <summary>
        /// Unexpected error.
        /// </summary>
        /// <param name="errorMessage">Error message.</param>
        /// <param name="stringTranslator">String translator.</param>
        /// <returns>Error.</returns>
        internal static Error UnexpectedError(string errorMessage, ITranslator stringTranslator)
        {
            return new Error(
                "API_UNEXPECTED_ERROR",
                stringTranslator.Translate("checkFailedUnexpectedErrorText", errorMessage),
                null);
        }

        /// <summary>
        /// API error response.
        /// </summary>
        /// <param name="code">Error code.</param>
        /// <param name="detail">Error detail.</param>
        /// <param name="stringTranslator">String translator.</param>
        /// <returns>Error.</returns>
        internal static Error ApiErrorResponse(string code, string detail, ITranslator stringTranslator)
        {
            return new Error(
                code,
                stringTranslator.Translate("checkFailedApiErrorResponseText", detail),
                null);
        }
    }
}
