/*
 * Holds the texts, flags, versions, icon and progress values shown for one download entry, all
 * filled in from outside through public setters, with strings starting empty and versions starting
 * at FullVersion.Empty. HasSameKeyAs matches entries on product name and both versions only, while
 * Equals also compares every displayed value. A caller can therefore tell apart "same item" from
 * "same item with nothing on screen changed". GetHashCode draws on the key fields alone, which
 * keeps it consistent with Equals.
 */
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Helpers;
using Welvidex.Updater.Translations;
using System.Windows;
using System.Windows.Media;
using SystemColors = System.Windows.SystemColors;

namespace Welvidex.Updater.Gui.ViewModels;

/// <summary>
/// View model representing a download state with formatted properties for UI binding.
/// </summary>
internal class DownloadStateDisplay : IEquatable<DownloadStateDisplay>, ISmartUpdateKey<DownloadStateDisplay>
{
    public string ProductName { get; set; } = string.Empty;

    public string DisplayName { get; set; } = string.Empty;

    public FullVersion CurrentVersion { get; set; } = FullVersion.Empty;

    public FullVersion TargetVersion { get; set; } = FullVersion.Empty;

    public DownloadState State { get; set; }

    public string StateText { get; set; } = string.Empty;

    public string ProgressText { get; set; } = string.Empty;

    public string ErrorMessage { get; set; } = string.Empty;

    public bool ShowInstallButton { get; set; }

    public bool HasDeferredUpdate { get; set; }

    public bool IsEnabled { get; set; }

    public string ReleaseDateFormatted { get; set; } = string.Empty;

    public string ReleaseDateTooltip { get; set; } = string.Empty;

    public string Icon { get; set; } = string.Empty;

    public bool IsComponent { get; set; }

    public int? ProgressPercentage { get; set; }

    public bool IsIndeterminate { get; set; }

    public Brush? ProgressBarColor { get; set; }

    public DateTimeOffset ReleaseDate { get; set; }

    public string? IconTooltip { get; set; }

    /// <summary>
    /// Product name plus current and target version form the entry's identity, so a change of
    /// state, text or progress still matches. The other entry must not be null, because its members
    /// are read without a check.
    /// </summary>
    public bool HasSameKeyAs(DownloadStateDisplay other)
    {
        return ProductName == other.ProductName &&
               CurrentVersion == other.CurrentVersion &&
               TargetVersion == other.TargetVersion;
    }

    public bool Equals(DownloadStateDisplay? other)
    {
        if (other is null)
        {
            return false;
        }

        // Strings are compared with ==, which is ordinal and case-sensitive. ProgressPercentage
        // uses lifted int? equality, so null equals null but null does not equal 0.
        return ProductName == other.ProductName &&
               DisplayName == other.DisplayName &&
               CurrentVersion == other.CurrentVersion &&
               TargetVersion == other.TargetVersion &&
               State == other.State &&
               StateText == other.StateText &&
               ProgressText == other.ProgressText &&
               ErrorMessage == other.ErrorMessage &&
               ShowInstallButton == other.ShowInstallButton &&
               HasDeferredUpdate == other.HasDeferredUpdate &&
               IsEnabled == other.IsEnabled &&
               ProgressPercentage == other.ProgressPercentage &&
               IsIndeterminate == other.IsIndeterminate &&
               ((ProgressBarColor is null && other.ProgressBarColor is null) ||
                (ProgressBarColor is not null && other.ProgressBarColor is not null &&
                 ProgressBarColor.ToString() == other.ProgressBarColor.ToString())) &&
               ReleaseDate == other.ReleaseDate &&
               ReleaseDateFormatted == other.ReleaseDateFormatted &&
               ReleaseDateTooltip == other.ReleaseDateTooltip &&
               Icon == other.Icon &&
               IsComponent == other.IsComponent &&
               IconTooltip == other.IconTooltip;
    }

    /// <summary>
    /// The as cast yields null for a null argument or any other type, and the typed overload then
    /// returns false.
    /// </summary>
    public override bool Equals(object? obj)
    {
        return Equals(obj as DownloadStateDisplay);
    }

    /// <summary>
    /// Only the key fields are hashed. Instances that are equal always share these fields and so
    /// always share a hash. These three properties must not change while the instance sits in a
    /// hashed collection.
    /// </summary>
    public override int GetHashCode()
    {
        return HashCode.Combine(ProductName, CurrentVersion, TargetVersion);
    }
}
