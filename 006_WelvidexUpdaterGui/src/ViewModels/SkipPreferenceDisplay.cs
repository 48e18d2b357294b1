using System.Windows.Input;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Helpers;
using Welvidex.Updater.Translations;

namespace Welvidex.Updater.Gui.ViewModels;

/// <summary>
/// View model for displaying a skip preference in the UI.
/// </summary>
internal class SkipPreferenceDisplay : IEquatable<SkipPreferenceDisplay>, ISmartUpdateKey<SkipPreferenceDisplay>
{
    #region Properties

    /// <summary>
    /// Product name.
    /// </summary>
    public string ProductName { get; set; } = string.Empty;

    /// <summary>
    /// Current local version.
    /// </summary>
    public PartialVersion CurrentVersion { get; set; } = PartialVersion.Empty;

    /// <summary>
    /// Target version.
    /// </summary>
    public FullVersion TargetVersion { get; set; } = FullVersion.Empty;

    /// <summary>
    /// Version block display string.
    /// </summary>
    public string VersionInfo { get; set; } = string.Empty;

    /// <summary>
    /// Skip type display.
    /// </summary>
    public SkipType SkipType { get; set; } = SkipType.SkipBuild;

    /// <summary>
    /// Skip type localized text.
    /// </summary>
    public string SkipTypeText { get; set; } = string.Empty;

    /// <summary>
    /// Deferred date display string.
    /// </summary>
    public string DeferredUntilText { get; set; } = string.Empty;

    /// <summary>
    /// Command to remove this skip preference.
    /// </summary>
    public ICommand? RemoveCommand { get; set; }

    #endregion

    #region ISmartUpdateKey Implementation

    public bool HasSameKeyAs(SkipPreferenceDisplay other) =>
        ProductName == other.ProductName &&
        CurrentVersion == other.CurrentVersion &&
        TargetVersion == other.TargetVersion &&
        SkipType == other.SkipType;

    #endregion

    #region IEquatable Implementation

    public bool Equals(SkipPreferenceDisplay? other)
    {
        if (other is null)
        {
            return false;
        }

        return ProductName == other.ProductName &&
               CurrentVersion == other.CurrentVersion &&
               TargetVersion == other.TargetVersion &&
               SkipType == other.SkipType &&
               VersionInfo == other.VersionInfo &&
               SkipTypeText == other.SkipTypeText &&
               DeferredUntilText == other.DeferredUntilText;
    }

    #endregion

    public override bool Equals(object? obj) => Equals(obj as SkipPreferenceDisplay);

    public override int GetHashCode() =>
        HashCode.Combine(ProductName, CurrentVersion, TargetVersion, SkipType);
}
