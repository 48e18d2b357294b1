namespace Welvidex.Updater.Service.Configuration;

using System.ComponentModel.DataAnnotations;
using Welvidex.Updater.Core.Constants;

/// <summary>
/// Configuration options for the WebApiClient.
/// </summary>
internal class WebApiClientOptions
{
	/// <summary>
	/// Configuration section name in appsettings.json.
	/// </summary>
	public const string SectionName = "WebApiClient";

	/// <summary>Name of the HttpClient that calls the update web API.</summary>
	public const string HttpClientServerName = "server";

	/// <summary>Name of the HttpClient that downloads update packages (absolute URLs, no API key).</summary>
	public const string HttpClientDownloadName = "download";

	/// <summary>Header that carries <see cref="ApiKey"/> to the update web API.</summary>
	public const string ApiKeyHeaderName = "X-Api-Key";

	/// <summary>
	/// Gets or sets the Web API base URL.
	/// </summary>
	[Required]
	[Url]
	public string BaseUrl { get; set; } = UpdaterConstants.PRODUCTION_BASE_URL;

	/// <summary>
	/// Gets or sets the HTTP request timeout in seconds.
	/// </summary>
	[Range( minimum: 1, maximum: 300 )]
	public int TimeoutSeconds { get; set; } = 30;

	/// <summary>
	/// Gets or sets the User-Agent header value.
	/// </summary>
	public string UserAgent { get; set; } = "Welvidex.Updater.Service/1.0";

	/// <summary>Key the update web API expects in <see cref="ApiKeyHeaderName"/>.</summary>
	public string ApiKey { get; set; } = string.Empty;
}
