namespace Welvidex.Updater.Service.Configuration;

using System.ComponentModel.DataAnnotations;

/// <summary>
/// Configuration options for the WebApiClient.
/// </summary>
internal class WebApiClientOptions
{
	/// <summary>
	/// Configuration section name in appsettings.json.
	/// </summary>
	public const string SectionName = "WebApiClient";

	/// <summary>
	/// Gets or sets the Web API base URL.
	/// </summary>
	[Required]
	[Url]
	public string BaseUrl { get; set; } = WebApiEndpoints.Current.ProductionUrl;

	/// <summary>
	/// Gets or sets the HTTP request timeout in seconds.
	/// </summary>
	[Range( minimum: 1, maximum: 300 )]
	public int TimeoutSeconds { get; set; } = 30;

	/// <summary>
	/// Gets or sets the User-Agent header value.
	/// </summary>
	public string UserAgent { get; set; } = "Welvidex.Updater.Service/1.0";
}
