namespace Welvidex.Updater.Service.Configuration;

using System.Text.Json;
using Welvidex.Updater.Service.Services.Requests;

/// <summary>
/// Factory for creating JsonSerializerOptions with Updater-specific converters.
/// </summary>
internal static class JsonSerializerOptionsFactory
{
	/// <summary>
	/// Creates default serializer options with camelCase naming and the Updater-specific converters.
	/// </summary>
	public static JsonSerializerOptions CreateDefault()
	{
		var options = new JsonSerializerOptions
		{
			PropertyNamingPolicy = JsonNamingPolicy.CamelCase,
		};

		options.Converters.Add( new FullVersionJsonConverter() );
		options.Converters.Add( new PartialVersionJsonConverter() );
		options.Converters.Add( new DriveInfoJsonConverter() );

		return options;
	}
}
