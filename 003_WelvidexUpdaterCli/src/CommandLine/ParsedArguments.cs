using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace Welvidex.Updater.Cli.CommandLine;

/// <summary>
/// The options given to a command, checked against the options it declares.
/// </summary>
internal sealed class ParsedArguments
{
    private readonly Dictionary<string, string> _values;

    private ParsedArguments(Dictionary<string, string> values)
    {
        _values = values;
    }

    /// <summary>
    /// Parses "--name value" pairs and "--flag" switches.
    /// </summary>
    /// <exception cref="ArgumentException">An unknown, repeated or incomplete option, or a required option is missing.</exception>
    public static ParsedArguments Parse(IReadOnlyList<string> args, IReadOnlyList<CommandOption> options)
    {
        var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        for (var i = 0; i < args.Count; i++)
        {
            var option = args[i].StartsWith("--", StringComparison.Ordinal)
                ? options.FirstOrDefault(o => string.Equals(o.Name, args[i].Substring(2), StringComparison.OrdinalIgnoreCase))
                : null;
            if (option == null)
            {
                throw new ArgumentException($"Unknown option '{args[i]}'.");
            }

            if (values.ContainsKey(option.Name))
            {
                throw new ArgumentException($"Option '--{option.Name}' is given twice.");
            }

            if (option.IsFlag)
            {
                values[option.Name] = bool.TrueString;
            }
            else if (i + 1 < args.Count && !args[i + 1].StartsWith("--", StringComparison.Ordinal))
            {
                values[option.Name] = args[++i];
            }
            else
            {
                throw new ArgumentException($"Option '--{option.Name}' needs a value.");
            }
        }

        var missing = options.FirstOrDefault(o => o.IsRequired && !values.ContainsKey(o.Name));
        if (missing != null)
        {
            throw new ArgumentException($"Option '--{missing.Name}' is required.");
        }

        return new ParsedArguments(values);
    }

    public string GetValue(string name)
    {
        return _values.TryGetValue(name, out var value) ? value : null;
    }

    public bool HasFlag(string name)
    {
        return _values.ContainsKey(name);
    }

    /// <summary>
    /// Reads a dotted version such as "1.2.3.4" with exactly <paramref name="partCount"/> non-negative parts.
    /// </summary>
    public bool TryGetVersion(string name, int partCount, out int[] parts)
    {
        var text = GetValue(name) ?? string.Empty;
        parts = text.Split('.')
            .Select(p => int.TryParse(p, NumberStyles.None, CultureInfo.InvariantCulture, out var value) ? value : -1)
            .ToArray();
        return parts.Length == partCount && parts.All(p => p >= 0);
    }
}
