using System.Text.Json;
using System.Text.Json.Serialization;

namespace Welvidex.Updater.Service.Services.Requests;

/// <summary>
/// Writes a drive as its name (root path) and reads it back from that name.
/// </summary>
internal class DriveInfoJsonConverter : JsonConverter<DriveInfo>
{
    public override DriveInfo Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options) =>
        new(reader.GetString() ?? throw new JsonException("Expected a drive name"));

    public override void Write(Utf8JsonWriter writer, DriveInfo value, JsonSerializerOptions options) =>
        writer.WriteStringValue(value.Name);
}
