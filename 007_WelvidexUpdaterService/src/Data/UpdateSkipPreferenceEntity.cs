using System.ComponentModel.DataAnnotations;

namespace Welvidex.Updater.Service.Data;

using System.ComponentModel.DataAnnotations;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;

/// <summary>
/// Entité de base de données pour les préférences de snooze (blocage).
/// </summary>
internal class UpdateSkipPreferenceEntity
{
	/// <summary>
	/// Gets or sets the unique identifier for this entity.
	/// </summary>
	[Key]
	public int Id { get; set; }

	/// <summary>
	/// Gets or sets the product name this preference applies to.
	/// </summary>
	[Required]
	[MaxLength( 255 )]
	public string ProductName { get; set; } = string.Empty;

	/// <summary>
	/// Gets or sets the current version the user is on when choosing to skip.
	/// </summary>
	public PartialVersion CurrentVersion { get; set; } = new PartialVersion();

	/// <summary>
	/// Gets or sets the target version that the user chose to skip.
	/// </summary>
	public FullVersion TargetVersion { get; set; } = new FullVersion();

	/// <summary>
	/// Gets or sets the type of skip preference.
	/// </summary>
	public SkipType SkipType { get; set; }

	/// <summary>
	/// Gets or sets the date until which updates are deferred (only for SkipType.DeferUntilTime).
	/// </summary>
	public DateTimeOffset? DeferUntil { get; set; }

	/// <summary>
	/// Gets or sets when this preference was created.
	/// </summary>
	public DateTimeOffset CreatedAt { get; set; }

	/// <summary>
	/// Converts this entity to a domain model.
	/// </summary>
	public UpdateSkipPreference ToDomainModel()
	{
		return new UpdateSkipPreference
		{
			ProductName = this.ProductName,
			CurrentVersion = this.CurrentVersion,
			TargetVersion = this.TargetVersion,
			SkipType = this.SkipType,
			DeferUntil = this.DeferUntil,
			CreatedAt = this.CreatedAt,
		};
	}

	/// <summary>
	/// Converts a domain model to this entity.
	/// </summary>
	public static UpdateSkipPreferenceEntity FromDomainModel( UpdateSkipPreference preference )
	{
		return new UpdateSkipPreferenceEntity
		{
			ProductName = preference.ProductName,
			CurrentVersion = preference.CurrentVersion,
			TargetVersion = preference.TargetVersion,
			SkipType = preference.SkipType,
			DeferUntil = preference.DeferUntil,
			CreatedAt = preference.CreatedAt,
		};
	}
}
