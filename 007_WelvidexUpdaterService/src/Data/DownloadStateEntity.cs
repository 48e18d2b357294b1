/*
 * Maps one stored download record to and from the DownloadStateInfo domain model, copying each
 * field across except Id. The stored record holds a missing release date as null. The domain model
 * uses DateTimeOffset.MinValue for the same case, and the two conversion methods translate between
 * these forms.
 */
using System.ComponentModel.DataAnnotations;

using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Service.Data;

internal class DownloadStateEntity
{
    [Key]
    public int Id { get; set; }

    /// <summary>
    /// ProductName, FilePath and ExpectedChecksum are marked required, and each MaxLength value
    /// bounds the length of its string column.
    /// </summary>
    [Required]
    [MaxLength(255)]
    public string ProductName { get; set; } = string.Empty;

    public FullVersion CurrentVersion { get; set; } = new();

    public FullVersion TargetVersion { get; set; } = new();

    [Required]
    [MaxLength(1000)]
    public string FilePath { get; set; } = string.Empty;

    [Required]
    [MaxLength(100)]
    public string ExpectedChecksum { get; set; } = string.Empty;

    [MaxLength(2000)]
    public string DownloadUrl { get; set; } = string.Empty;

    public DownloadState State { get; set; }

    public DateTimeOffset CreatedAt { get; set; }

    public DateTimeOffset UpdatedAt { get; set; }

    public long FileSize { get; set; }

    public DateTimeOffset? ReleaseDate { get; set; }

    [MaxLength(1000)]
    public string? ErrorMessage { get; set; }

    /// <summary>
    /// A null ReleaseDate becomes DateTimeOffset.MinValue here, so the returned domain object
    /// always carries a non-null date.
    /// </summary>
    public DownloadStateInfo ToDomainModel()
    {
        return new DownloadStateInfo
        {
            ProductName = ProductName,
            CurrentVersion = CurrentVersion,
            TargetVersion = TargetVersion,
            FilePath = FilePath,
            ExpectedChecksum = ExpectedChecksum,
            DownloadUrl = DownloadUrl,
            State = State,
            CreatedAt = CreatedAt,
            UpdatedAt = UpdatedAt,
            FileSize = FileSize,
            ReleaseDate = ReleaseDate ?? DateTimeOffset.MinValue,
            ErrorMessage = ErrorMessage,
        };
    }

    public static DownloadStateEntity FromDomainModel(DownloadStateInfo stateInfo)
    {
        return new DownloadStateEntity
        {
            ProductName = stateInfo.ProductName,
            CurrentVersion = stateInfo.CurrentVersion,
            TargetVersion = stateInfo.TargetVersion,
            FilePath = stateInfo.FilePath,
            ExpectedChecksum = stateInfo.ExpectedChecksum,
            DownloadUrl = stateInfo.DownloadUrl,
            State = stateInfo.State,
            CreatedAt = stateInfo.CreatedAt,
            UpdatedAt = stateInfo.UpdatedAt,
            FileSize = stateInfo.FileSize,
            ReleaseDate = stateInfo.ReleaseDate != DateTimeOffset.MinValue ? stateInfo.ReleaseDate : null,
            ErrorMessage = stateInfo.ErrorMessage,
        };
    }
}
