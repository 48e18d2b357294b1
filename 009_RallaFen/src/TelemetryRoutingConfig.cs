using System;
using System.Collections.Generic;

namespace RallaFen
{
    /// <summary>
    /// Where one event goes: Google Analytics 4, the Welvidex telemetry gateway, or both.
    /// </summary>
    public sealed class TelemetryRouting
    {
        public bool SaveToGA4;
        public bool SaveToWelvidexTelemetry;
    }

    /// <summary>
    /// The event routing served by the telemetry gateway at GET &lt;root&gt;/event-routing:
    /// { "default": { "save_to_ga4": false, "save_to_welvidex_telemetry": true },
    ///   "events": { "launch_app": { "save_to_ga4": true, "save_to_welvidex_telemetry": true }, ... } }
    /// An event not listed takes "default", and without one DefaultConfig (gateway only).
    /// </summary>
    public sealed class TelemetryRoutingConfig
    {
        public static TelemetryRouting DefaultConfig { get; } = new TelemetryRouting { SaveToGA4 = false, SaveToWelvidexTelemetry = true };

        private TelemetryRouting defaultRouting = DefaultConfig;
        private readonly Dictionary<string, TelemetryRouting> eventRoutings = new Dictionary<string, TelemetryRouting>();

        public TelemetryRouting GetRoutingForEvent(string eventName)
        {
            return eventName != null && eventRoutings.TryGetValue(eventName, out TelemetryRouting routing) ? routing : defaultRouting;
        }

        /// <summary>
        /// Hand-written like ConsumptionResponseParser; malformed parts are skipped, it never throws.
        /// </summary>
        public static TelemetryRoutingConfig ParseFromJson(string json)
        {
            var config = new TelemetryRoutingConfig();
            if (string.IsNullOrWhiteSpace(json))
                return config;
            try
            {
                string defaultBody = ObjectBody(json, 0, "\"default\"", out _);
                if (defaultBody != null)
                    config.defaultRouting = ParseRouting(defaultBody);

                string eventsBody = ObjectBody(json, 0, "\"events\"", out _);
                int pos = 0;
                while (eventsBody != null && pos < eventsBody.Length)
                {
                    int keyStart = eventsBody.IndexOf('"', pos);
                    int keyEnd = keyStart < 0 ? -1 : eventsBody.IndexOf('"', keyStart + 1);
                    if (keyEnd < 0)
                        break;
                    string name = eventsBody.Substring(keyStart + 1, keyEnd - keyStart - 1);
                    string entry = ObjectBody(eventsBody, keyStart, "\"" + name + "\"", out pos);
                    if (entry == null)
                        break;
                    config.eventRoutings[name] = ParseRouting(entry);
                }
            }
            catch
            {
            }
            return config;
        }

        /// <summary>
        /// The text inside the braces of the object that follows key (searched from start), and in
        /// next the index after its closing brace; null when there is none.
        /// </summary>
        private static string ObjectBody(string json, int start, string key, out int next)
        {
            next = json.Length;
            int keyIdx = json.IndexOf(key, start, StringComparison.OrdinalIgnoreCase);
            int open = keyIdx < 0 ? -1 : json.IndexOf('{', keyIdx + key.Length);
            int close = open < 0 ? -1 : ConsumptionResponseParser.FindMatchingBrace(json, open);
            if (close < 0)
                return null;
            next = close + 1;
            return json.Substring(open + 1, close - open - 1);
        }

        private static TelemetryRouting ParseRouting(string body)
        {
            return new TelemetryRouting
            {
                SaveToGA4 = ReadBool(body, "save_to_ga4"),
                SaveToWelvidexTelemetry = ReadBool(body, "save_to_welvidex_telemetry")
            };
        }

        private static bool ReadBool(string body, string key)
        {
            string needle = "\"" + key + "\"";
            int idx = body.IndexOf(needle, StringComparison.OrdinalIgnoreCase);
            int colon = idx < 0 ? -1 : body.IndexOf(':', idx + needle.Length);
            return colon >= 0 && body.Substring(colon + 1).TrimStart().StartsWith("true", StringComparison.OrdinalIgnoreCase);
        }
    }
}
