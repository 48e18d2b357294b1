/*
 * Builds a consumption request as hand-written JSON and reads the matching response without a JSON
 * library. ToJson writes the string fields in a fixed order, then the consumption map, and escapes
 * every string through JsonString. Parse finds the "consumption" object and uses FindMatchingBrace
 * to cut out the object and then each entry inside it. ExtractNumber then reads "maximum" and
 * "current" from each entry into a ConsumptionAmount. Malformed input gives an empty or partial
 * dictionary rather than an exception.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;

namespace RallaFen
{
	/// <summary>
	/// One parsed limit and usage pair; a field missing from the response arrives here as 0,
	/// because ExtractNumber returns 0 when it finds no number.
	/// </summary>
	public struct ConsumptionAmount
	{
		public double Maximum;
		public double Current;

		public ConsumptionAmount(double maximum, double current)
		{
			Maximum = maximum;
			Current = current;
		}
	}

	/// <summary>
	/// Consumption request body, serialised as hand-built JSON.
	/// </summary>
	internal sealed class ConsumptionRequest
	{
		public string Umn;
		public string SerialNumber;
		public string LicenseType;
		public string ApplicationName;
		public string OperationGuid;
		/// <summary>
		/// Each key becomes a JSON member name; a null dictionary is written as an empty object.
		/// </summary>
		public Dictionary<string, double> Consumption;

		/// <summary>
		/// Every string field is followed by a comma because the consumption object is always
		/// written last; null fields are written as "" rather than JSON null.
		/// </summary>
		public string ToJson()
		{
			StringBuilder sb = new StringBuilder();
			sb.Append('{');

			sb.Append("\"umn\":").Append(JsonString(Umn)).Append(',');
			sb.Append("\"serial_number\":").Append(JsonString(SerialNumber)).Append(',');
			sb.Append("\"license_type\":").Append(JsonString(LicenseType)).Append(',');
			sb.Append("\"application_name\":").Append(JsonString(ApplicationName)).Append(',');
			sb.Append("\"operation_guid\":").Append(JsonString(OperationGuid)).Append(',');

			// consumption: { "SEATS": 1.0, ... }
			sb.Append("\"consumption\":{");
			if (Consumption != null)
			{
				bool first = true;
				foreach (KeyValuePair<string, double> kv in Consumption)
				{
					if (!first)
					{
						sb.Append(',');
					}
					first = false;
					sb.Append(JsonString(kv.Key)).Append(':');
					// The "R" format with the invariant culture always uses '.' as the decimal
					// point and writes a value that parses back to the same double, e.g. 1.0
					// becomes 1 and 0.25 becomes 0.25.
					sb.Append(kv.Value.ToString("R", CultureInfo.InvariantCulture));
				}
			}
			sb.Append('}');

			sb.Append('}');
			return sb.ToString();
		}

		internal static string JsonString(string s)
		{
			if (s == null)
			{
				return "\"\"";
			}
			StringBuilder result = new StringBuilder(s.Length + 2);
			result.Append('"');
			foreach (char c in s)
			{
				switch (c)
				{
					case '"': result.Append("\\\""); break;
					case '\\': result.Append("\\\\"); break;
					case '\b': result.Append("\\b"); break;
					case '\f': result.Append("\\f"); break;
					case '\n': result.Append("\\n"); break;
					case '\r': result.Append("\\r"); break;
					case '\t': result.Append("\\t"); break;
					default:
						if (c < 0x20)
						{
							result.Append("\\u").Append(((int)c).ToString("X4"));
						}
						else
						{
							result.Append(c);
						}
						break;
				}
			}
			result.Append('"');
			return result.ToString();
		}
	}

	/// <summary>
	/// Tiny, dependency-free parser for the fixed-shape response:
	/// { "consumption": { "SEATS": { "maximum": 5, "current": 1 }, ... } }
	/// </summary>
	internal static class ConsumptionResponseParser
	{
		public static Dictionary<string, ConsumptionAmount> Parse(string json)
		{
			Dictionary<string, ConsumptionAmount> result = new Dictionary<string, ConsumptionAmount>();
			if (string.IsNullOrWhiteSpace(json))
			{
				return result;
			}

			try
			{
				// Locate the "consumption" object.
				int consumptionKeyIdx = json.IndexOf("\"consumption\"", StringComparison.OrdinalIgnoreCase);
				if (consumptionKeyIdx < 0)
				{
					return result;
				}
				int openBrace = json.IndexOf('{', consumptionKeyIdx + "\"consumption\"".Length);
				if (openBrace < 0)
				{
					return result;
				}
				int closeBrace = FindMatchingBrace(json, openBrace);
				if (closeBrace < 0)
				{
					return result;
				}

				string body = json.Substring(openBrace + 1, closeBrace - openBrace - 1);

				// Iterate over "KEY": { maximum, current } entries.
				int pos = 0;
				while (pos < body.Length)
				{
					// Each key is the text between the next two quotes, and its entry is the next
					// brace-balanced object. For example, "SEATS": { "maximum": 5, "current": 1 }
					// yields key SEATS with (5, 1).
					int keyStart = body.IndexOf('"', pos);
					if (keyStart < 0)
					{
						break;
					}
					int keyEnd = body.IndexOf('"', keyStart + 1);
					if (keyEnd < 0)
					{
						break;
					}
					string key = body.Substring(keyStart + 1, keyEnd - keyStart - 1);

					int entryOpen = body.IndexOf('{', keyEnd + 1);
					if (entryOpen < 0)
					{
						break;
					}
					int entryClose = FindMatchingBrace(body, entryOpen);
					if (entryClose < 0)
					{
						break;
					}
					string entry = body.Substring(entryOpen + 1, entryClose - entryOpen - 1);

					double maximum = ExtractNumber(entry, "maximum");
					double current = ExtractNumber(entry, "current");
					// A key that appears twice keeps the later entry.
					result[key] = new ConsumptionAmount(maximum, current);

					// Resuming after the entry's closing brace stops quoted names inside it from
					// being read as the next key.
					pos = entryClose + 1;
				}
			}
			catch
			{
				// Never let a parse failure leak to the caller.
			}

			return result;
		}

		/// <summary>
		/// openIdx must point at '{'. Depth rises on each '{' and falls on each '}', and the index
		/// where it returns to 0 is returned, or -1 if the string ends first. For "{a{b}c}" from 0,
		/// depth goes 1, 2, 1, 0 and the result is 6.
		/// </summary>
		internal static int FindMatchingBrace(string s, int openIdx)
		{
			int depth = 0;
			for (int i = openIdx; i < s.Length; i++)
			{
				char c = s[i];
				if (c == '{')
				{
					depth++;
				}
				else if (c == '}')
				{
					depth--;
					if (depth == 0)
					{
						return i;
					}
				}
			}
			return -1;
		}

		/// <summary>
		/// Finds the first case-insensitive match of the quoted key, skips whitespace after the
		/// colon, then takes the run of digits, signs, dots and exponent letters. It returns 0 if
		/// any step fails. For example, "current": 1.5e2 gives 150, while a quoted "5" gives 0
		/// because the quote ends the run at once.
		/// </summary>
		private static double ExtractNumber(string body, string key)
		{
			string needle = "\"" + key + "\"";
			int idx = body.IndexOf(needle, StringComparison.OrdinalIgnoreCase);
			if (idx < 0)
			{
				return 0;
			}
			int colon = body.IndexOf(':', idx + needle.Length);
			if (colon < 0)
			{
				return 0;
			}
			int start = colon + 1;
			while (start < body.Length && char.IsWhiteSpace(body[start])) start++;
			int end = start;
			while (end < body.Length && "0123456789+-.eE".IndexOf(body[end]) >= 0)
			{
				end++;
			}
			if (end <= start)
			{
				return 0;
			}
			double value;
			string raw = body.Substring(start, end - start);
			// The run is only checked against the character set, so text such as 1-2 reaches
			// TryParse, fails and yields 0.
			if (double.TryParse(raw, NumberStyles.Float, CultureInfo.InvariantCulture, out value))
			{
				return value;
			}
			return 0;
		}
	}
}
