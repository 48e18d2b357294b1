/*
 * Works out which update environment the app targets by reading a per-user registry string and
 * mapping it to a display name, a base URL and a production flag. EnvironmentHelper.Current runs
 * Resolve on first access and caches the resulting EnvironmentInfo for the process lifetime, so
 * later registry edits are not seen until restart. A non-Windows host, a read failure, or a
 * missing or blank value all become an empty string, which maps to Production.
 */
using Microsoft.Win32;

namespace Welvidex.Updater.Gui.Utilities;

/// <summary>
/// Resolved environment information.
/// </summary>
internal sealed class EnvironmentInfo
{
    public EnvironmentInfo(string displayName, string baseUrl, bool isProduction)
    {
        DisplayName = displayName;
        BaseUrl = baseUrl;
        IsProduction = isProduction;
    }

    /// <summary>
    /// Human-readable environment name for UI display.
    /// </summary>
    public string DisplayName { get; }

    /// <summary>
    /// Staging base URL for this environment.
    /// </summary>
    public string BaseUrl { get; }

    /// <summary>
    /// Whether this is the Production environment.
    /// </summary>
    public bool IsProduction { get; }
}

/// <summary>
/// Resolves environment from user-level registry with graceful fallback.
/// </summary>
internal static class EnvironmentHelper
{
    /// <summary>
    /// Lazy&lt;T&gt; built from a delegate is thread-safe by default, so Resolve runs once even if
    /// several threads read Current at the same time.
    /// </summary>
    private static readonly Lazy<EnvironmentInfo> _current = new(Resolve);

    /// <summary>
    /// Gets the current environment (resolved once, cached for app lifetime).
    /// </summary>
    public static EnvironmentInfo Current => _current.Value;

    private static EnvironmentInfo Resolve()
    {
        var environment = ReadEnvironmentFromRegistry();

        var baseUrl = GetBaseUrl(environment);
        var displayName = GetDisplayName(environment);
        // True only for an empty value or "Production" in any case: "" gives true, "qa" gives
        // false.
        var isProduction = string.IsNullOrEmpty(environment) ||
                           environment.Equals("Production", StringComparison.OrdinalIgnoreCase);

        return new EnvironmentInfo(displayName, baseUrl, isProduction);
    }

    private static string ReadEnvironmentFromRegistry()
    {
        if (!OperatingSystem.IsWindows())
        {
            return string.Empty;
        }

        try
        {
            using var key = Registry.CurrentUser.OpenSubKey(@"Software\ArgoUpdate");
            var value = key?.GetValue("Environment") as string;
            // Whitespace-only values become empty, but values are not trimmed, so " QA " matches
            // neither Staging nor QA later.
            return string.IsNullOrWhiteSpace(value) ? string.Empty : value;
        }
        catch
        {
            return string.Empty;
        }
    }

    private static string GetBaseUrl(string environment)
    {
        // Ordinal, case-insensitive matching: "staging" matches, and anything other than Staging
        // or QA, including empty, gets the production URL.
        if (environment.Equals("Staging", StringComparison.OrdinalIgnoreCase))
        {
            return "https://updatev2.dev.welvidex.com";
        }

        if (environment.Equals("QA", StringComparison.OrdinalIgnoreCase))
        {
            return "https://updatev2.dev.qa.welvidex.com";
        }

        return "https://updatev2.welvidex.com";
    }

    /// <summary>
    /// Uses the same matching as GetBaseUrl, so the displayed name always agrees with the chosen
    /// URL.
    /// </summary>
    private static string GetDisplayName(string environment)
    {
        if (environment.Equals("Staging", StringComparison.OrdinalIgnoreCase))
        {
            return "Staging";
        }

        if (environment.Equals("QA", StringComparison.OrdinalIgnoreCase))
        {
            return "QA";
        }

        return "Production";
    }
}
