/*
 * Converts PartialVersion values to and from JSON objects with integer Major, Minor and Patch
 * members. The base class receives the name list, builds instances through CreateInstance and
 * writes members through WriteProperties.
 */
using Welvidex.Updater.Core.Models;
using System.Collections.Generic;
using System.Text.Json;

namespace Welvidex.Updater.Service.Services.Requests
{
    internal class PartialVersionJsonConverter : VersionJsonConverterBase<PartialVersion>
    {
        /// <summary>
        /// One shared list, built once and used by every converter instance.
        /// </summary>
        private static readonly IReadOnlyList<string> _requiredProperties = [nameof(PartialVersion.Major), nameof(PartialVersion.Minor), nameof(PartialVersion.Patch)];

        protected override IReadOnlyList<string> RequiredProperties => _requiredProperties;

        protected override PartialVersion CreateInstance(Dictionary<string, int> propertyValues, JsonSerializerOptions options)
        {
            // Keys go through GetPropertyName with the same options, so they must match the form
            // the dictionary was filled with. A missing key makes the indexer throw
            // KeyNotFoundException.
            int major = propertyValues[GetPropertyName(nameof(PartialVersion.Major), options)];
            int minor = propertyValues[GetPropertyName(nameof(PartialVersion.Minor), options)];
            int patch = propertyValues[GetPropertyName(nameof(PartialVersion.Patch), options)];

            return new PartialVersion(major, minor, patch);
        }

        protected override void WriteProperties(Utf8JsonWriter writer, PartialVersion value, JsonSerializerOptions options)
        {
            // Uses the same GetPropertyName mapping as CreateInstance, so the names written match
            // the keys read.
            writer.WriteNumber(GetPropertyName(nameof(PartialVersion.Major), options), value.Major);
            writer.WriteNumber(GetPropertyName(nameof(PartialVersion.Minor), options), value.Minor);
            writer.WriteNumber(GetPropertyName(nameof(PartialVersion.Patch), options), value.Patch);
        }
    }
}
