using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Service.Services.Downloads;

/// <summary>
/// Where a product's update stands between its download and its installation.
/// </summary>
internal enum PendingUpdateStatus
{
	Downloading,
	ReadyToInstall,
	ReadyToInstallDeferredUntilClosed,
	Failed,
}

internal static class PendingUpdateStatusExtensions
{
	public static bool IsReadyToInstall( this PendingUpdateStatus status ) =>
		status is PendingUpdateStatus.ReadyToInstall or PendingUpdateStatus.ReadyToInstallDeferredUntilClosed;

	/// <summary>True when a downloaded installer file stands behind the status.</summary>
	public static bool IsFile( this PendingUpdateStatus status ) => status.IsReadyToInstall();
}

/// <summary>
/// A product's pending update as the background service handles it, read from its download state row.
/// </summary>
internal readonly record struct PendingDownload(
	string productName,
	FullVersion currentVersion,
	FullVersion targetVersion,
	PendingUpdateStatus status,
	string? filePath,
	DateTimeOffset updatedAt,
	string? statusDetails )
{
	public PendingDownload WithStatus( PendingUpdateStatus newStatus ) => this with { status = newStatus };

	/// <summary>
	/// Whether the update still has to be installed, given the version now installed (null: not registered any more).
	/// </summary>
	public (string reason, bool isStillValid) CheckIfStillValid( FullVersion? installedVersion )
	{
		if ( installedVersion is null )
			return ("the product is not registered any more", false);
		if ( installedVersion >= targetVersion )
			return ($"version {installedVersion} is already installed", false);
		if ( status.IsFile() && ( filePath is null || !File.Exists( filePath ) ) )
			return ("the downloaded installer is missing", false);
		return ("still to install", true);
	}

	internal static PendingDownload FromState( DownloadStateInfo state, bool deferred ) => new(
		state.ProductName,
		state.CurrentVersion,
		state.TargetVersion,
		state.State switch
		{
			DownloadState.Downloaded or DownloadState.Verified => deferred
				? PendingUpdateStatus.ReadyToInstallDeferredUntilClosed
				: PendingUpdateStatus.ReadyToInstall,
			DownloadState.Failed => PendingUpdateStatus.Failed,
			_ => PendingUpdateStatus.Downloading,
		},
		state.FilePath,
		state.UpdatedAt,
		state.ErrorMessage );

	internal static DownloadState ToDownloadState( PendingUpdateStatus status ) => status switch
	{
		PendingUpdateStatus.Downloading => DownloadState.Downloading,
		PendingUpdateStatus.Failed => DownloadState.Failed,
		_ => DownloadState.Verified,
	};
}

/// <summary>Where a download stands for the tray icon.</summary>
internal enum DownloadOperationStatus
{
	InProgress,
	Completed,
	Failed,
}

/// <summary>A download as the tray icon shows it.</summary>
internal sealed record DownloadOperationProgress( string ProductName, FullVersion Version, DownloadOperationStatus Status, double ProgressRatio );
