using System;
using System.IO;
using System.Security.Cryptography;
using System.Threading.Tasks;

namespace Welvidex.Updater.Core.Utilities;

/// <summary>
/// Helper class for computing and validating file checksums for secure update verification.
/// </summary>
internal static class FileChecksumHelper
{
    /// <summary>
    /// Computes the SHA256 checksum of a file asynchronously.
    /// </summary>
    public static async Task<string> ComputeSha256ChecksumAsync(string filePath)
    {
        if (string.IsNullOrWhiteSpace(filePath) || !File.Exists(filePath))
            return string.Empty;

        try
        {
            return await Task.Run(() =>
            {
                using var sha256 = SHA256.Create();
                using var stream = File.OpenRead(filePath);
                var hash = sha256.ComputeHash(stream);
                return BitConverter.ToString(hash).Replace("-", string.Empty);
            });
        }
        catch
        {
            return string.Empty;
        }
    }

    /// <summary>
    /// Validates that the file at the given path matches the expected SHA256 checksum.
    /// </summary>
    public static async Task<bool> ValidateChecksumAsync(string filePath, string expectedChecksum)
    {
        if (string.IsNullOrWhiteSpace(expectedChecksum))
            return false;

        var actualChecksum = await ComputeSha256ChecksumAsync(filePath);
        return string.Equals(actualChecksum, expectedChecksum, StringComparison.OrdinalIgnoreCase);
    }
}
