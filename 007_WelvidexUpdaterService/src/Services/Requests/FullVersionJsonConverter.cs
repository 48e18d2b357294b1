/*
 * Reads and writes FullVersion values as JSON objects with four integer fields, MajorVersion,
 * MinorVersion, PatchVersion and Revision, plugging into a shared base converter. The base calls
 * RequiredProperties, CreateInstance and WriteProperties. Every field name goes through
 * ConvertPropertyName with the active serializer options, so reading and writing use the same JSON
 * names.
 */
using System.Collections.Generic;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Service.Services.Requests;

/// <summary>
/// JSON converter for the non-generic FullVersion type to preserve type name.
/// </summary>
internal class FullVersionJsonConverter : VersionJsonConverterBase<FullVersion>
{
    private static readonly IReadOnlyList<string> _requiredProperties = 
    [
        "MajorVersion",
        "MinorVersion",
        "PatchVersion",
        "Revision"
    ];

    /// <summary>
    /// The base converter reads this list to know which integer fields a FullVersion object must
    /// have.
    /// </summary>
    protected override IReadOnlyList<string> RequiredProperties => _requiredProperties;

    /// <summary>
    /// The dictionary keys are looked up under the converted names, so they must match what
    /// WriteProperties writes for the same options.
    /// </summary>
    protected override FullVersion CreateInstance(Dictionary<string, int> propertyValues, System.Text.Json.JsonSerializerOptions options)
    {
        return new FullVersion(
            GetPropertyValue(propertyValues, ConvertPropertyName("MajorVersion", options)),
            GetPropertyValue(propertyValues, ConvertPropertyName("MinorVersion", options)),
            GetPropertyValue(propertyValues, ConvertPropertyName("PatchVersion", options)),
            GetPropertyValue(propertyValues, ConvertPropertyName("Revision", options)));
    }

    protected override void WriteProperties(System.Text.Json.Utf8JsonWriter writer, FullVersion value, System.Text.Json.JsonSerializerOptions options)
    {
        writer.WriteNumber(ConvertPropertyName("MajorVersion", options), value.Major);
        
        writer.WriteNumber(ConvertPropertyName("MinorVersion", options), value.Minor);
        
        writer.WriteNumber(ConvertPropertyName("PatchVersion", options), value.Patch);
        
        // The Revision field is filled from value.Build, and CreateInstance passes Revision back
        // as the fourth constructor argument.
        writer.WriteNumber(ConvertPropertyName("Revision", options), value.Build);
    }
}
