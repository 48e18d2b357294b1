/*
 * Asks the update Web API whether a product has a newer version and turns every outcome into a
 * Result of UpdateInfo or Error. It sends a body-less POST to a relative URI built from the
 * product name, current version and update strategy. It parses the JSON reply either as UpdateInfo
 * or, for failed status codes, as problem details. Successful answers are cached in memory per
 * product, version and strategy for twelve hours. Failures are never cached, so the next call
 * retries the API.
 */
using System.Collections.Concurrent;
using System.Net.Http.Headers;
using System.Text.Json;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Results;
using Welvidex.Updater.Service.Configuration;
using Welvidex.Updater.Service.Errors;
using Welvidex.Updater.Service.Models;
using Welvidex.Updater.Service.Services.Requests;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Service for communicating with the WelvidexUpdater Web API.
/// Manages update availability checks with automatic caching.
/// </summary>
internal class WebApiClientService
{
    /// <summary>
    /// Created once and shared by all instances, so success and error bodies are parsed with the
    /// same naming rules.
    /// </summary>
    private static readonly JsonSerializerOptions _jsonOptions = JsonSerializerOptionsFactory.CreateDefault();
    
    private readonly ILogger<WebApiClientService> _logger;
    private readonly HttpClient _httpClient;
    private readonly ITranslator _translator;
    /// <summary>
    /// Holds only successful lookups. An expired entry stays until the same key is requested again
    /// and is then removed.
    /// </summary>
    private readonly ConcurrentDictionary<string, CachedUpdateInfo> _updateCache;
    private readonly TimeSpan _cacheExpiration;

    public WebApiClientService(
        ILogger<WebApiClientService> logger,
        HttpClient httpClient,
        ITranslator translator)
    {
        _logger = logger;
        _httpClient = httpClient;
        _translator = translator;
        _updateCache = new ConcurrentDictionary<string, CachedUpdateInfo>();
        // Fixed at twelve hours and not settable through the constructor.
        _cacheExpiration = TimeSpan.FromHours(12);
    }

    /// <summary>
    /// Check if update is available for the specified product.
    /// Returns cached result if available and not expired, otherwise fetches from API.
    /// </summary>
    /// <param name="productName">Name of the product to check for updates</param>
    /// <param name="currentVersion">Current version of the installed product</param>
    /// <param name="updateStrategy">Strategy for selecting which version fields to compare</param>
    /// <returns>Result containing UpdateInfo if successful, or Error with problem details if request fails</returns>
    public async Task<Result<UpdateInfo, Error>> CheckForUpdatesAsync(string productName, FullVersion currentVersion, UpdateStrategy updateStrategy = UpdateStrategy.Major)
    {
        try
        {
            // Combining all three inputs gives each strategy for the same product and version its
            // own entry.
            var cacheKey = $"{productName}:{currentVersion}:{updateStrategy}";
            
            // Check cache first
            if (_updateCache.TryGetValue(cacheKey, out var cachedUpdateInfo))
            {
                // Strict comparison: an entry cached 11 hours 59 minutes ago is returned, but one
                // exactly 12 hours old is refetched.
                if (DateTimeOffset.UtcNow - cachedUpdateInfo.CachedAt < _cacheExpiration)
                {
                    _logger.LogDebug("Returning cached update info for {ProductName} (age: {Age})", productName, DateTimeOffset.UtcNow - cachedUpdateInfo.CachedAt);
                    return Result<UpdateInfo, Error>.Success(cachedUpdateInfo.UpdateInfo);
                }
                
                // Cache expired, remove it
                _ = _updateCache.TryRemove(cacheKey, out _);
                _logger.LogDebug("Cache expired for {ProductName}, fetching fresh data", productName);
            }
            
            _logger.LogDebug("Checking for updates: Product={ProductName}, CurrentVersion={CurrentVersion} ({FormattedVersion}), Strategy={Strategy}",
                productName, currentVersion, currentVersion.Build, updateStrategy);

            var encodedProductName = Uri.EscapeDataString(productName);
            var strategyValue = updateStrategy.ToString();
            // The URI is relative, so it depends on the HttpClient's BaseAddress. The strategy is
            // sent as its enum name without escaping, while the product name and version string
            // are escaped.
            var requestUri = $"{encodedProductName}?currentVersion={Uri.EscapeDataString(currentVersion.ToString())}&updateStrategy={strategyValue}";
            // The POST carries no body; all inputs travel in the path and query string.
            using var request = new HttpRequestMessage(HttpMethod.Post, requestUri);
            // Existing Accept values are cleared so the request asks only for JSON.
            request.Headers.Accept.Clear();
            request.Headers.Accept.Add(new MediaTypeWithQualityHeaderValue(System.Net.Mime.MediaTypeNames.Application.Json));

            var response = await _httpClient.SendAsync(request);
            // The body is read before checking the status because both the success and the error
            // branches need it.
            var responseContent = await response.Content.ReadAsStringAsync();

            if (response.IsSuccessStatusCode)
            {
                // A success status with a blank body becomes an EmptyResponse failure and is not
                // cached.
                if (string.IsNullOrWhiteSpace(responseContent))
                {
                    _logger.LogWarning("API returned success but with empty response for product {ProductName}", productName);
                    return Result<UpdateInfo, Error>.Failure(DomainErrors.Api.EmptyResponse(productName, _translator));
                }

                try
                {
                    // A body holding the JSON literal null deserializes to null and takes the
                    // InvalidJsonResponse branch below.
                    var updateInfo = JsonSerializer.Deserialize<UpdateInfo>(responseContent, _jsonOptions);
                    if (updateInfo is not null)
                    {
                        _logger.LogDebug("Update available: {AvailableVersion} for product {ProductName}",
                            updateInfo.Version, productName);
                        
                        // Cache the result
                        _updateCache[cacheKey] = new CachedUpdateInfo
                        {
                            UpdateInfo = updateInfo,
                            CachedAt = DateTimeOffset.UtcNow
                        };
                        
                        return Result<UpdateInfo, Error>.Success(updateInfo);
                    }
                    else
                    {
                        _logger.LogWarning("API returned success but deserialization returned null for product {ProductName}", productName);
                        return Result<UpdateInfo, Error>.Failure(
                            DomainErrors.Api.InvalidJsonResponse(productName, _translator));
                    }
                }
                catch (JsonException ex)
                {
                    _logger.LogError(ex, "Failed to deserialize successful response for {ProductName}", productName);
                    return Result<UpdateInfo, Error>.Failure(
                        DomainErrors.Api.DeserializationFailed(productName, _translator));
                }
            }
            else
            {
                // Try to deserialize as ProblemDetailsResponse
                if (!string.IsNullOrWhiteSpace(responseContent))
                {
                    try
                    {
                        var problemDetails = JsonSerializer.Deserialize<ProblemDetailsResponse>(responseContent, _jsonOptions);
                        if (problemDetails is not null)
                        {
                            _logger.LogWarning("Failed to check for updates. Status: {StatusCode}, Title: {Title}, Detail: {Detail}", 
                                problemDetails.Status, problemDetails.Title, problemDetails.Detail);
                            
                            // Create Error from ProblemDetailsResponse
                            var error = DomainErrors.Api.ApiErrorResponse(
                                problemDetails.Title ?? Constants.unableToFetchUpdatesForProduct,
                                problemDetails.Detail ?? problemDetails.Type ?? Constants.noDetailsAvailable,
                                _translator);
                            
                            return Result<UpdateInfo, Error>.Failure(error);
                        }
                    }
                    catch (JsonException)
                    {
                        // If deserialization fails, log as warning and fall through to default error
                        _logger.LogWarning("Failed to deserialize error response. Status: {StatusCode}, Product: {ProductName}, Response: {Response}",
                            response.StatusCode, productName, responseContent);
                    }
                }
                else
                {
                    _logger.LogWarning("Failed to check for updates. Status: {StatusCode}, Product: {ProductName}",
                        response.StatusCode, productName);
                }
                
                // If we couldn't parse the response or there was no content
                return Result<UpdateInfo, Error>.Failure(
                    DomainErrors.Api.RequestFailed((int)response.StatusCode, _translator));
            }
        }
        catch (HttpRequestException ex)
        {
            _logger.LogError(ex, "Failed to check for updates for product {ProductName}", productName);
            var error = DomainErrors.Api.NetworkError(ex.Message, _translator);
            return Result<UpdateInfo, Error>.Failure(error);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Unexpected error checking for updates for product {ProductName}", productName);
            return Result<UpdateInfo, Error>.Failure(
                DomainErrors.Api.UnexpectedError(ex.Message, _translator));
        }
    }

    /// <summary>
    /// Pairs the API answer with the UTC time it was stored; the age check compares against
    /// CachedAt.
    /// </summary>
    private class CachedUpdateInfo
    {
        /// <summary>
        /// The object initializer that stores an entry always sets this, so the null-forgiving
        /// default is never read.
        /// </summary>
        public UpdateInfo UpdateInfo { get; set; } = null!;
        public DateTimeOffset CachedAt { get; set; }
    }
}
