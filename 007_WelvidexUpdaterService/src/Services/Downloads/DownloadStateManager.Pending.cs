using Microsoft.EntityFrameworkCore;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;

namespace Welvidex.Updater.Service.Services.Downloads;

/// <summary>
/// The background service's view of the download states: one pending update per product (downloading, ready to
/// install, deferred, failed) and the versions the user vetoed (kept as skip-build preferences).
/// </summary>
internal partial class DownloadStateManager
{
	private static readonly DownloadState[] DoneStates = [DownloadState.Installed, DownloadState.AvailableUpdate, DownloadState.SkippedUpdate];

	public async Task<PendingDownload?> GetPendingDownloadAsync( string productName )
	{
		var pending = await GetAllPendingDownloadsAsync();
		return pending.Where( p => string.Equals( p.productName, productName, StringComparison.OrdinalIgnoreCase ) )
			.OrderByDescending( p => p.updatedAt )
			.Select( p => (PendingDownload?)p )
			.FirstOrDefault();
	}

	public async Task<IReadOnlyList<PendingDownload>> GetAllPendingDownloadsAsync()
	{
		using var context = _dbContextFactory();
		var states = ( await context.DownloadStates.AsNoTracking().ToListAsync() )
			.Where( e => !DoneStates.Contains( e.State ) )
			.Select( e => e.ToDomainModel() )
			.ToList();
		var vetoes = await context.UpdateSkipPreferences.AsNoTracking()
			.Where( p => p.SkipType == SkipType.SkipBuild )
			.ToListAsync();

		return states.Select( s => PendingDownload.FromState( s,
				vetoes.Any( v => v.ProductName == s.ProductName && v.TargetVersion == s.TargetVersion ) ) )
			.ToList();
	}

	/// <summary>Drops the pending update of a product (of every product when none is named), file included.</summary>
	public async Task ClearPendingAsync( string? productName = null )
	{
		foreach ( var state in await GetAllDownloadStatesAsync() )
		{
			if ( !DoneStates.Contains( state.State ) && ( productName is null || state.ProductName == productName ) )
				await RemoveDownloadStateAndFileAsync( state );
		}
	}

	public async Task AddOrUpdatePendingAsync( PendingDownload pending ) =>
		await UpdateDownloadStateAsync( pending.productName, pending.currentVersion, PendingDownload.ToDownloadState( pending.status ), pending.statusDetails );

	/// <summary>Records that the user does not want <paramref name="targetVersion"/> installed automatically.</summary>
	public async Task AddVetoedVersionAsync( string productName, FullVersion targetVersion )
	{
		// The update the user turns down: downloaded, or only offered (available, not downloaded)
		var update = ( await GetAllDownloadStatesAsync() ).FirstOrDefault( s =>
			string.Equals( s.ProductName, productName, StringComparison.OrdinalIgnoreCase ) && s.TargetVersion == targetVersion );
		using var context = _dbContextFactory();
		var known = ( await context.UpdateSkipPreferences.Where( p => p.ProductName == productName && p.SkipType == SkipType.SkipBuild ).ToListAsync() )
			.Any( p => p.TargetVersion == targetVersion );
		if ( known )
			return;

		context.UpdateSkipPreferences.Add( UpdateSkipPreferenceEntity.FromDomainModel( new UpdateSkipPreference
		{
			ProductName = productName,
			CurrentVersion = update?.CurrentVersion ?? PartialVersion.Empty,
			TargetVersion = targetVersion,
			SkipType = SkipType.SkipBuild,
			CreatedAt = DateTimeOffset.UtcNow,
		} ) );
		await context.SaveChangesAsync();
	}

	public async Task MarkAsInstalledAsync( string productName )
	{
		var pending = await GetPendingDownloadAsync( productName );
		if ( pending is { } p )
			await UpdateDownloadStateAsync( p.productName, p.currentVersion, DownloadState.Installed );
	}

	/// <summary>Every download with its progress; active while its state is Downloading.</summary>
	public IEnumerable<(DownloadOperationProgress Progress, bool IsActive)> AllDownloads
	{
		get
		{
			using var context = _dbContextFactory();
			return context.DownloadStates.AsNoTracking().ToList().Select( e =>
			{
				var status = e.State switch
				{
					DownloadState.Downloading or DownloadState.Pending => DownloadOperationStatus.InProgress,
					DownloadState.Failed => DownloadOperationStatus.Failed,
					_ => DownloadOperationStatus.Completed,
				};
				var ratio = e.FileSize > 0 && File.Exists( e.FilePath ) ? (double)new FileInfo( e.FilePath ).Length / e.FileSize : 0;
				return (new DownloadOperationProgress( e.ProductName, e.TargetVersion, status, ratio ), e.State == DownloadState.Downloading);
			} ).ToList();
		}
	}

	public bool IsDownloadActive( string productName ) =>
		AllDownloads.Any( d => d.IsActive && d.Progress.ProductName == productName );
}
