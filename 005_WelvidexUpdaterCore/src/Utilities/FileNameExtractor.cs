using System;
using System.IO;
using System.Text.RegularExpressions;

namespace Welvidex.Updater.Core.Utilities;

/// <summary>
/// Extracts filenames from URLs and HTTP headers.
/// Supports both quoted-string and RFC 5987 (filename*) Content-Disposition parameters.
/// </summary>
internal static partial class FileNameExtractor
{
    private static readonly TimeSpan RegexTimeout = TimeSpan.FromMilliseconds(500);

    /// <summary>
    /// Matches Content-Disposition filename parameter (quoted or unquoted).
    /// Examples: filename="test.msp", filename=test.msp
    /// </summary>
    private static readonly Regex FilenameRegex = new(
        @"filename\s*=\s*""?([^"";\r\n]+)""?",
        RegexOptions.IgnoreCase | RegexOptions.Compiled,
        RegexTimeout);

    /// <summary>
    /// Matches Content-Disposition filename* parameter (RFC 5987 encoded).
    /// Examples: filename*=utf-8'en'file.msp, filename*=utf-8''file.msp
    /// </summary>
    private static readonly Regex FilenameStarRegex = new(
        @"filename\*\s*=\s*([^\s;]+)",
        RegexOptions.IgnoreCase | RegexOptions.Compiled,
        RegexTimeout);

    /// <summary>
    /// Extracts a safe filename from the path of a download URL.
    /// </summary>
    /// <param name="downloadUrl">The download URL (e.g., "https://example.com/path/file.msp")</param>
    /// <returns>Safe filename, or null if extraction fails</returns>
    public static string ExtractFromUrl(string downloadUrl)
    {
        if (string.IsNullOrWhiteSpace(downloadUrl))
            return null;

        try
        {
            // Extract filename from URL path
            var uri = new Uri(downloadUrl);
            var segments = uri.AbsolutePath.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            
            if (segments.Length == 0)
                return null;

            var candidateName = segments[^1];
            
            // URL-decode the filename
            candidateName = Uri.UnescapeDataString(candidateName);

            // Validate: must be a safe filename
            if (!IsSafeFileName(candidateName))
                return null;

            if (IsAllowedExtension(Path.GetExtension(candidateName).ToLowerInvariant()))
            {
                return candidateName;
            }

            return null;
        }
        catch (Exception)
        {
            return null;
        }
    }

    /// <summary>
    /// Extracts a filename from HTTP response Content-Disposition header.
    /// Supports both:
    /// - quoted-string: filename="test.msp"
    /// - RFC 5987 (encoded): filename*=...
    /// 
    /// This enables downloads from indirect/dynamic URLs (e.g., "server.com/download?id=123")
    /// where the response provides the filename via Content-Disposition header.
    /// </summary>
    /// <param name="contentDisposition">Content-Disposition header value</param>
    /// <returns>Safe filename, or null if extraction fails or no valid filename found</returns>
    public static string ExtractFromContentDisposition(string contentDisposition)
    {
        if (string.IsNullOrWhiteSpace(contentDisposition))
            return null;

        try
        {
            // Try RFC 5987 first (filename*=)
            try
            {
                var starMatch = FilenameStarRegex.Match(contentDisposition);
                if (starMatch.Success && starMatch.Groups.Count > 1)
                {
                    var encoded = starMatch.Groups[1].Value.Trim();
                    encoded = encoded.Substring(encoded.LastIndexOf('\'') + 1); // drop the charset'language' prefix
                    if (!string.IsNullOrWhiteSpace(encoded))
                    {
                        var decoded = Uri.UnescapeDataString(encoded);
                        if (IsSafeFileName(decoded))
                            return decoded;
                    }
                }
            }
            catch (RegexMatchTimeoutException)
            {
                // Regex took too long, give up
                return null;
            }

            // Fallback to quoted-string, simpler format
            // Examples: filename="test.msp", filename=test.msp
            try
            {
                var fileMatch = FilenameRegex.Match(contentDisposition);
                if (fileMatch.Success && fileMatch.Groups.Count > 1)
                {
                    var candidateName = fileMatch.Groups[1].Value.Trim();
                    if (IsSafeFileName(candidateName))
                        return candidateName;
                }
            }
            catch (RegexMatchTimeoutException)
            {
                // Regex took too long, give up
                return null;
            }

            return null;
        }
        catch (Exception)
        {
            return null;
        }
    }

    /// <summary>
    /// Resolves the actual download filename, preferring the Content-Disposition header
    /// and falling back to the URL path.
    /// </summary>
    /// <param name="downloadUrl">The initial download URL</param>
    /// <param name="contentDisposition">Content-Disposition header from response (optional)</param>
    /// <returns>Safe filename determined from URL and/or Content-Disposition header</returns>
    public static string ExtractFileName(string downloadUrl, string contentDisposition = null)
    {
        // Priority 1: Content-Disposition header (most accurate when available)
        if (!string.IsNullOrWhiteSpace(contentDisposition))
        {
            var cdFileName = ExtractFromContentDisposition(contentDisposition);
            if (!string.IsNullOrWhiteSpace(cdFileName))
                return cdFileName;
        }

        // Priority 2: URL path component
        var urlFileName = ExtractFromUrl(downloadUrl);
        if (!string.IsNullOrWhiteSpace(urlFileName))
            return urlFileName;

        // No filename could be determined
        return null;
    }
}
