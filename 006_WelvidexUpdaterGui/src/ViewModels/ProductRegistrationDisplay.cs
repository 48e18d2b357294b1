/*
 * Holds the name, version, last-check and last-failure texts, icon and flags shown for one product
 * registration, filled in from outside through public setters. HasSameKeyAs identifies an entry by
 * name and version alone. Equals compares every property, so any change in the shown values makes
 * two instances unequal. GetHashCode uses the same two key fields, which keeps equal instances on
 * equal hashes.
 */
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Helpers;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;
using Image = System.Windows.Controls.Image;

namespace Welvidex.Updater.Gui.ViewModels;

/// <summary>
/// View model representing a displayable product registration with formatted properties for UI binding.
/// </summary>
internal class ProductRegistrationDisplay : IEquatable<ProductRegistrationDisplay>, ISmartUpdateKey<ProductRegistrationDisplay>
{
    public string Name { get; set; } = string.Empty;

    public string DisplayName { get; set; } = string.Empty;

    public FullVersion Version { get; set; } = FullVersion.Empty;

    public string LastCheckedFormatted { get; set; } = string.Empty;

    public string LastCheckedTooltip { get; set; } = string.Empty;

    public string LastFailedFormatted { get; set; } = string.Empty;

    public string LastFailedTooltip { get; set; } = string.Empty;

    public string Icon { get; set; } = string.Empty;

    public string IconTooltip { get; set; } = string.Empty;

    /// <summary>
    /// Indicates whether the last version check failed.
    /// </summary>
    public bool IsLastCheckFailed { get; set; }

    /// <summary>
    /// Indicates whether this product is a component.
    /// </summary>
    public bool IsComponent { get; set; }

    /// <summary>
    /// Name and version alone identify a registration, so new check times or a changed failure flag
    /// still match on key. The other entry must not be null, since it is read without a check.
    /// </summary>
    public bool HasSameKeyAs(ProductRegistrationDisplay other)
    {
        return Name == other.Name && Version == other.Version;
    }

    public bool Equals(ProductRegistrationDisplay? other)
    {
        if (other is null)
        {
            return false;
        }

        // All properties are compared, strings ordinally and case-sensitively, so a tooltip
        // differing only in case counts as a change.
        return Name == other.Name &&
               DisplayName == other.DisplayName &&
               Version == other.Version &&
               LastCheckedFormatted == other.LastCheckedFormatted &&
               LastCheckedTooltip == other.LastCheckedTooltip &&
               LastFailedFormatted == other.LastFailedFormatted &&
               LastFailedTooltip == other.LastFailedTooltip &&
               IsLastCheckFailed == other.IsLastCheckFailed &&
               IsComponent == other.IsComponent &&
               IconTooltip == other.IconTooltip &&
               Icon == other.Icon;
    }

    /// <summary>
    /// A null argument or an object of another type becomes null through the as cast and so returns
    /// false.
    /// </summary>
    public override bool Equals(object? obj)
    {
        return Equals(obj as ProductRegistrationDisplay);
    }

    /// <summary>
    /// Hashes only Name and Version, matching HasSameKeyAs. Equal instances share both, so their
    /// hashes agree.
    /// </summary>
    public override int GetHashCode()
    {
        return HashCode.Combine(Name, Version);
    }
}
