using System;
using System.IO;
using System.Linq;

namespace Welvidex.Updater.Core.Utilities;

/// <summary>
/// Rules a downloaded file name must pass: a plain name, no path, an installer extension.
/// </summary>
internal static partial class FileNameExtractor
{
    private const int MaxFileNameLength = 255;

    /// <summary>
    /// Installer kinds the updater knows how to run.
    /// </summary>
    private static readonly string[] AllowedExtensions = { ".exe", ".msi", ".msp" };

    /// <summary>
    /// Characters never allowed in a file name, on Windows as here.
    /// </summary>
    private static readonly char[] InvalidFileNameChars =
        Path.GetInvalidFileNameChars().Concat(new[] { '\\', '/', ':', '*', '?', '"', '<', '>', '|' }).Distinct().ToArray();

    private static bool IsSafeFileName(string fileName)
    {
        return !string.IsNullOrWhiteSpace(fileName)
               && fileName.Length <= MaxFileNameLength
               && fileName.IndexOfAny(InvalidFileNameChars) < 0
               && fileName.Trim('.').Length > 0;
    }

    private static bool IsAllowedExtension(string extension)
    {
        return AllowedExtensions.Contains(extension);
    }
}
