using System;

namespace Welvidex.Updater.Core.Utilities;

/// <summary>
/// Shared validator for update download URLs to prevent SSRF and malware download attacks.
/// Only allows trusted hosts and validates URL structure.
/// </summary>
internal static class DownloadUrlValidator
{
    /// <summary>
    /// Trusted hosts and domains allowed for update downloads.
    /// Downloads from other domains are blocked for security.
    /// </summary>
    private static readonly string[] AllowedDomains = new[]
    {
        "updates.example",
    };

    /// <summary>
    /// Validates the complete update URL including scheme, domain, and path security.
    /// Prevents SSRF, malware redirection, and local file access attacks.
    /// </summary>
    public static bool IsValidDownloadUrl(string downloadUrl)
    {
        return IsValidDownloadUrl(downloadUrl, out _);
    }

    /// <summary>
    /// Validates the complete update URL including scheme, domain, and path security.
    /// Prevents SSRF, malware redirection, and local file access attacks.
    /// Provides detailed failure reason for user feedback before download starts.
    /// </summary>
    public static bool IsValidDownloadUrl(string downloadUrl, out string failureReason)
    {
        failureReason = null;

        if (string.IsNullOrWhiteSpace(downloadUrl))
        {
            failureReason = "Download URL is empty";
            return false;
        }

        try
        {
            if (!Uri.TryCreate(downloadUrl, UriKind.Absolute, out var uri))
            {
                failureReason = "URL is not properly formatted";
                return false;
            }

            // Only allow HTTPS for security
            if (!uri.Scheme.Equals(Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase))
            {
                failureReason = "Only HTTPS URLs are allowed";
                return false;
            }

            // Validate against allowed domains (case-insensitive)
            var host = uri.Host.ToLowerInvariant();
            bool domainAllowed = false;
            foreach (var allowedDomain in AllowedDomains)
            {
                // Check for exact match or subdomain match (e.g., "cdn.updates.example")
                if (string.Equals(host, allowedDomain, StringComparison.OrdinalIgnoreCase) ||
                    host.EndsWith("." + allowedDomain, StringComparison.OrdinalIgnoreCase))
                {
                    domainAllowed = true;
                    break;
                }
            }

            if (!domainAllowed)
            {
                failureReason = $"Download host '{host}' is not in allowed update servers list. Allowed: {string.Join(", ", AllowedDomains)}";
                return false;
            }

            // 1. Check for URL encoding/decoding issues
            if (downloadUrl.IndexOf('@') >= 0)
            {
                // @ symbol can be used to bypass host validation
                failureReason = "URLs with @ symbol are not allowed";
                return false;
            }

            // 2. Check for double encoding
            var decodedUrl = Uri.UnescapeDataString(downloadUrl);
            if (decodedUrl != downloadUrl && Uri.UnescapeDataString(decodedUrl) != decodedUrl)
            {
                // URL still differs after a second decoding - potential bypass via double encoding
                failureReason = "URL encoding issues detected (possible bypass attempt)";
                return false;
            }

            // 3. Check for path traversal in path (../../)
            if (downloadUrl.Contains("../"))
            {
                failureReason = "Path traversal detected (..)";
                return false;
            }

            // 4. Check for localhost references
            var atIndex = downloadUrl.IndexOf("@");
            if (atIndex >= 0)
            {
                var afterAt = downloadUrl.Substring(atIndex + 3);
                if (afterAt.IndexOf("localhost") >= 0)
                {
                    failureReason = "Localhost access not allowed";
                    return false;
                }
            }

            // Limit URL length
            if (downloadUrl.Length > 2048)
            {
                failureReason = "URL exceeds maximum length (2048 characters)";
                return false;
            }

            return true;
        }
        catch (Exception)
        {
            failureReason = "URL validation error";
            return false;
        }
    }
}
