using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Gui.ViewModels;

/// <summary>
/// View model for displaying version release date and file size.
/// </summary>
internal class VersionDetailsViewModel : ViewModelBase
{
    #region Fields

    private FullVersion _version = FullVersion.Empty;
    private DateTimeOffset? _releaseDate;
    private long? _fileSize;

    #endregion

    #region Properties

    /// <summary>
    /// The version these details belong to.
    /// </summary>
    public FullVersion Version
    {
        get => _version;
        set => SetProperty(ref _version, value);
    }

    /// <summary>
    /// Release date (nullable - only available from manifest).
    /// </summary>
    public DateTimeOffset? ReleaseDate
    {
        get => _releaseDate;
        set
        {
            if (SetProperty(ref _releaseDate, value))
            {
                OnPropertyChanged(nameof(ReleaseDateDisplay));
            }
        }
    }

    /// <summary>
    /// File size in bytes (nullable - only available from manifest).
    /// </summary>
    public long? FileSize
    {
        get => _fileSize;
        set
        {
            if (SetProperty(ref _fileSize, value))
            {
                OnPropertyChanged(nameof(FileSizeDisplay));
            }
        }
    }

    /// <summary>
    /// Formatted release date for display.
    /// </summary>
    public string ReleaseDateDisplay => ReleaseDate?.ToLocalTime().ToString("yyyy-MM-dd") ?? string.Empty;

    /// <summary>
    /// Formatted file size for display.
    /// </summary>
    public string FileSizeDisplay => FileSize.HasValue ? FormatFileSize(FileSize.Value) : string.Empty;

    #endregion

    private static string FormatFileSize(long bytes)
    {
        if (bytes < 1024)
        {
            return $"{bytes} B";
        }

        double size = bytes;
        string[] units = ["KB", "MB", "GB", "TB"];
        foreach (string unit in units)
        {
            size /= 1024;
            if (size < 1024)
            {
                return $"{size:F2} {unit}";
            }
        }

        return $"{size / 1024:F2} PB";
    }
}
