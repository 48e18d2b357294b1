using System.ComponentModel.DataAnnotations;

using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Service.Data;

internal class ProductRegistrationEntity
{
    [Key]
    public int Id { get; set; }

    /// <summary>
    /// Name is the only required string here. DisplayName and both anchor fields may stay empty
    /// within their length limits.
    /// </summary>
    [Required]
    [MaxLength(255)]
    public string Name { get; set; } = string.Empty;

    [MaxLength(255)]
    public string DisplayName { get; set; } = string.Empty;

    public FullVersion Version { get; set; } = new();

    [MaxLength(1000)]
    public string AnchorFilePath { get; set; } = string.Empty;

    [MaxLength(64)]
    public string AnchorFileChecksum { get; set; } = string.Empty;

    public DateTimeOffset RegisteredAt { get; set; }

    public DateTimeOffset? LastChecked { get; set; }

    public DateTimeOffset? LastFailedCheck { get; set; }

    public UpdateStrategy UpdateStrategy { get; set; }

    public bool IsComponent { get; set; }

    /// <summary>
    /// Both nullable timestamps become DateTimeOffset.MinValue when null. For example, a record
    /// whose LastChecked is null yields a registration with LastChecked equal to MinValue.
    /// </summary>
    public ProductRegistration ToDomainModel()
    {
        return new ProductRegistration
        {
            Name = Name,
            DisplayName = DisplayName,
            Version = Version,
            AnchorFilePath = AnchorFilePath,
            AnchorFileChecksum = AnchorFileChecksum,
            RegisteredAt = RegisteredAt,
            LastChecked = LastChecked ?? DateTimeOffset.MinValue,
            LastFailedCheck = LastFailedCheck ?? DateTimeOffset.MinValue,
            UpdateStrategy = UpdateStrategy,
            IsComponent = IsComponent,
        };
    }

    public static ProductRegistrationEntity FromDomainModel(ProductRegistration registration)
    {
        return new ProductRegistrationEntity
        {
            Name = registration.Name,
            DisplayName = registration.DisplayName,
            Version = registration.Version,
            AnchorFilePath = registration.AnchorFilePath,
            AnchorFileChecksum = registration.AnchorFileChecksum,
            RegisteredAt = registration.RegisteredAt,
            LastChecked = registration.LastChecked != DateTimeOffset.MinValue ? registration.LastChecked : null,
            LastFailedCheck = registration.LastFailedCheck != DateTimeOffset.MinValue ? registration.LastFailedCheck : null,
            UpdateStrategy = registration.UpdateStrategy,
            IsComponent = registration.IsComponent,
        };
    }

    /// <summary>
    /// Writes onto this instance instead of creating a new one, so Id and Name keep their current
    /// values. The remaining fields take the source's values, with the same MinValue-to-null rule
    /// applied to both check timestamps.
    /// </summary>
    public void UpdateFromDomainModel(ProductRegistration source)
    {
        DisplayName = source.DisplayName;
        Version = source.Version;
        AnchorFilePath = source.AnchorFilePath;
        AnchorFileChecksum = source.AnchorFileChecksum;
        RegisteredAt = source.RegisteredAt;
        LastChecked = source.LastChecked != DateTimeOffset.MinValue ? source.LastChecked : null;
        LastFailedCheck = source.LastFailedCheck != DateTimeOffset.MinValue ? source.LastFailedCheck : null;
        UpdateStrategy = source.UpdateStrategy;
        IsComponent = source.IsComponent;
    }
}
