namespace Welvidex.Updater.Service.Data;

using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;

/// <summary>
/// Entité de base de données pour les paramètres utilisateur.
/// </summary>
internal class UserSettingsEntity
{
	/// <summary>
	/// Gets or sets the unique identifier.
	/// </summary>
	public int Id { get; set; }

	/// <summary>
	/// Gets or sets the schema version for migration support.
	/// </summary>
	public int SchemaVersion { get; set; }

	/// <summary>
	/// Gets or sets the maximum download speed in bytes per second.
	/// </summary>
	public long? MaxDownloadBytesPerSecond { get; set; }

	/// <summary>
	/// Gets or sets the periodic check interval in minutes.
	/// </summary>
	public int PeriodicCheckIntervalMinutes { get; set; }

	/// <summary>
	/// Gets or sets the minimum hours before re-checking a product.
	/// </summary>
	public int MinimumHoursBeforeRecheckPerProduct { get; set; }

	/// <summary>
	/// Gets or sets the download failure retry delay in minutes.
	/// </summary>
	public int FailedDownloadRetryDelayMinutes { get; set; }

	/// <summary>
	/// Gets or sets the obsolete operations cleanup delay in seconds.
	/// </summary>
	public int ObsoleteOperationsCleanupDelaySeconds { get; set; }

	/// <summary>
	/// Gets or sets the cleanup timer initial delay in seconds.
	/// </summary>
	public int CleanupTimerInitialDelaySeconds { get; set; }

	/// <summary>
	/// Gets or sets the cleanup timer interval in minutes.
	/// </summary>
	public int CleanupTimerIntervalMinutes { get; set; }

	/// <summary>
	/// Gets or sets the delay display duration for Later button in hours.
	/// </summary>
	public int LaterDeferHours { get; set; }

	/// <summary>
	/// Gets or sets the last known policy mode.
	/// </summary>
	public int LastKnownPolicyMode { get; set; }

	/// <summary>
	/// Converts this entity to a domain model.
	/// </summary>
	public UserSettings ToDomainModel()
	{
		return new UserSettings
		{
			MaxDownloadBytesPerSecond = this.MaxDownloadBytesPerSecond,
			PeriodicCheckInterval = this.PeriodicCheckIntervalMinutes,
			MinimumHoursBeforeRecheckPerProduct = this.MinimumHoursBeforeRecheckPerProduct,
			FailedDownloadRetryDelay = this.FailedDownloadRetryDelayMinutes,
			ObsoleteOperationsCleanupDelay = this.ObsoleteOperationsCleanupDelaySeconds,
			CleanupTimerInitialDelay = this.CleanupTimerInitialDelaySeconds,
			CleanupTimerInterval = this.CleanupTimerIntervalMinutes,
			LaterDeferDuration = this.LaterDeferHours,
			LastKnownPolicyMode = (ManualUpdatePolicyMode)this.LastKnownPolicyMode,
		};
	}

	/// <summary>
	/// Converts a domain model to this entity.
	/// </summary>
	public static UserSettingsEntity FromDomainModel( UserSettings settings )
	{
		var entity = new UserSettingsEntity();
		entity.UpdateFromSettings( settings );
		return entity;
	}

	/// <summary>
	/// Updates this entity with values from a UserSettings model.
	/// </summary>
	public void UpdateFromSettings( UserSettings settings )
	{
		this.SchemaVersion = 3; // Latest schema version
		this.MaxDownloadBytesPerSecond = settings.MaxDownloadBytesPerSecond;
		this.PeriodicCheckIntervalMinutes = settings.PeriodicCheckInterval;
		this.MinimumHoursBeforeRecheckPerProduct = settings.MinimumHoursBeforeRecheckPerProduct;
		this.FailedDownloadRetryDelayMinutes = settings.FailedDownloadRetryDelay;
		this.ObsoleteOperationsCleanupDelaySeconds = settings.ObsoleteOperationsCleanupDelay;
		this.CleanupTimerInitialDelaySeconds = settings.CleanupTimerInitialDelay;
		this.CleanupTimerIntervalMinutes = settings.CleanupTimerInterval;
		this.LaterDeferHours = settings.LaterDeferDuration;
		this.LastKnownPolicyMode = (int)settings.LastKnownPolicyMode;
	}
}
