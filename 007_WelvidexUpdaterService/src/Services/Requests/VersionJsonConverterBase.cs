using System.Text.Json;
using System.Text.Json.Serialization;

namespace Welvidex.Updater.Service.Services.Requests;

/// <summary>
/// Reads and writes a version as a JSON object of integer parts, named after the serializer's naming policy.
/// </summary>
internal abstract class VersionJsonConverterBase<T> : JsonConverter<T>
{
    protected abstract IReadOnlyList<string> RequiredProperties { get; }

    protected abstract T CreateInstance(Dictionary<string, int> propertyValues, JsonSerializerOptions options);

    protected abstract void WriteProperties(Utf8JsonWriter writer, T value, JsonSerializerOptions options);

    public override T Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
    {
        if (reader.TokenType != JsonTokenType.StartObject)
        {
            throw new JsonException($"Expected an object for {typeof(T).Name}");
        }

        var values = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        while (reader.Read() && reader.TokenType != JsonTokenType.EndObject)
        {
            var name = reader.GetString()!;
            reader.Read();
            if (reader.TokenType == JsonTokenType.Number)
            {
                values[name] = reader.GetInt32();
            }
            else
            {
                reader.Skip();
            }
        }

        foreach (var required in RequiredProperties)
        {
            if (!values.ContainsKey(GetPropertyName(required, options)))
            {
                throw new JsonException($"Missing property {GetPropertyName(required, options)} for {typeof(T).Name}");
            }
        }

        return CreateInstance(values, options);
    }

    public override void Write(Utf8JsonWriter writer, T value, JsonSerializerOptions options)
    {
        writer.WriteStartObject();
        WriteProperties(writer, value, options);
        writer.WriteEndObject();
    }

    protected static string ConvertPropertyName(string name, JsonSerializerOptions options) =>
        options.PropertyNamingPolicy?.ConvertName(name) ?? name;

    protected static string GetPropertyName(string name, JsonSerializerOptions options) => ConvertPropertyName(name, options);

    protected static int GetPropertyValue(Dictionary<string, int> propertyValues, string name) => propertyValues[name];
}
