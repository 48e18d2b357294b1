/*
 * Keeps per-product download records in the database, keyed by product name and current version,
 * and manages the downloaded file on disk. Each database call opens its own context, and reads and
 * removals fetch all of a product's records before matching the version in memory with CompareTo.
 * The update, cleanup, conversion and removal methods build on the get, save and remove methods,
 * so a record must be saved before it can be updated. Only the save rethrows; the other database
 * methods log and return null, an empty list or nothing.
 */
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.Logging;
using System.IO;
using System.Security.Cryptography;

namespace Welvidex.Updater.Service.Services.Downloads;

internal partial class DownloadStateManager
{
	private readonly ILogger<DownloadStateManager> _logger;
	private readonly Func<ProductStorageDbContext> _dbContextFactory;

	public DownloadStateManager(ILogger<DownloadStateManager> logger, ProductStorageDbContextFactory dbContextFactory)
	{
		_logger = logger;
		// Each call of this delegate creates a new context, which every caller disposes with
		// using, so no context is shared between operations.
		_dbContextFactory = () => dbContextFactory.CreateDbContext(Array.Empty<string>());
	}

	public async Task SaveDownloadStateAsync(DownloadStateInfo stateInfo)
	{
		try
		{
			using var context = _dbContextFactory();

			// This lookup matches CurrentVersion with == inside the query, whereas the get and
			// remove paths compare versions in memory with CompareTo.
			var existing = await context.DownloadStates
				.FirstOrDefaultAsync(ds => ds.ProductName == stateInfo.ProductName &&
										   ds.CurrentVersion == stateInfo.CurrentVersion);

			// An existing record is updated in place with the incoming values, so its product name
			// and current version stay unchanged.
			if (existing != null)
			{
				existing.TargetVersion = stateInfo.TargetVersion;
				existing.FilePath = stateInfo.FilePath;
				existing.ExpectedChecksum = stateInfo.ExpectedChecksum;
				existing.FileSize = stateInfo.FileSize;
				existing.DownloadUrl = stateInfo.DownloadUrl;
				// UpdatedAt is always set to the current time here, overriding whatever value
				// stateInfo carries.
				existing.UpdatedAt = DateTimeOffset.UtcNow;
				existing.ReleaseDate = stateInfo.ReleaseDate;
				existing.ErrorMessage = stateInfo.ErrorMessage;
				existing.State = stateInfo.State;
			}
			else
			{
				context.DownloadStates.Add(DownloadStateEntity.FromDomainModel(stateInfo));
			}

			await context.SaveChangesAsync();
			_logger.LogInformation("Download state saved for {ProductName}, version {Version}, {FileSize} bytes",
				stateInfo.ProductName, stateInfo.CurrentVersion, stateInfo.FileSize);
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to save download state for {ProductName} version {Version}",
				stateInfo.ProductName, stateInfo.CurrentVersion);
			// Rethrows after logging, so callers such as ConvertToAvailableUpdateAsync see the
			// failure unless they catch it themselves.
			throw;
		}
	}

	public async Task<DownloadStateInfo?> GetDownloadStateAsync(string productName, PartialVersion currentVersion)
	{
		try
		{
			using var context = _dbContextFactory();

			// Only the product filter runs in the query; every record for the product is loaded so
			// the version can be matched in memory below.
			var entities = await context.DownloadStates
				.AsNoTracking()
				.Where(ds => ds.ProductName == productName)
				.ToListAsync();

			// If several records compare equal to the version, the first one in the loaded list is
			// returned.
			var entity = entities.FirstOrDefault(ds => ds.CurrentVersion.CompareTo(currentVersion) == 0);

			if (entity == null)
				return null;

			return entity.ToDomainModel();
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to get download state for {ProductName} version {Version}", productName, currentVersion);
			// A failure returns null, which callers cannot tell apart from a missing record.
			return null;
		}
	}

	public async Task<IEnumerable<DownloadStateInfo>> GetAllDownloadStatesAsync()
	{
		try
		{
			using var context = _dbContextFactory();

			var entities = await context.DownloadStates
				.AsNoTracking()
				.ToListAsync();

			return entities.Select(e => e.ToDomainModel()).ToList();
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to get download states");
			return Enumerable.Empty<DownloadStateInfo>();
		}
	}

	public async Task RemoveDownloadStateAsync(string productName, PartialVersion currentVersion)
	{
		try
		{
			using var context = _dbContextFactory();

			var candidates = await context.DownloadStates
				.Where(ds => ds.ProductName == productName)
				.ToListAsync();

			// Every record whose version compares equal is removed, so duplicates are deleted
			// together and counted in the log.
			var entities = candidates
				.Where(ds => ds.CurrentVersion.CompareTo(currentVersion) == 0)
				.ToList();

			// With no match, SaveChanges is skipped and nothing is logged.
			if (entities.Count > 0)
			{
				context.DownloadStates.RemoveRange(entities);
				await context.SaveChangesAsync();
				_logger.LogInformation("Removed {Count} download state record(s) for {ProductName} version {Version}", entities.Count, productName, currentVersion);
			}
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to remove download state for {ProductName} version {Version}", productName, currentVersion);
		}
	}

	public async Task UpdateDownloadStateAsync(string productName, PartialVersion currentVersion, DownloadState newState, string? errorMessage = null)
	{
		try
		{
			// A missing record makes this a no-op; no new record is created.
			var stateInfo = await GetDownloadStateAsync(productName, currentVersion);
			if (stateInfo == null)
				return;

			stateInfo.State = newState;
			stateInfo.UpdatedAt = DateTimeOffset.UtcNow;

			// A null message keeps the previous error, while an empty string replaces it.
			if (errorMessage != null)
				stateInfo.ErrorMessage = errorMessage;

			// Failures rethrown by the save are caught and logged by the handler below, so this
			// method does not throw.
			await SaveDownloadStateAsync(stateInfo);
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to update download state for {ProductName} version {Version} to {State}", productName, currentVersion, newState);
		}
	}

	/// <summary>
	/// Checks if the download file exists and matches the expected hash.
	/// </summary>
	public async Task<bool> VerifyDownloadIntegrityAsync(DownloadStateInfo stateInfo)
	{
		// A missing file fails the check without opening or hashing anything.
		if (!File.Exists(stateInfo.FilePath))
		{
			_logger.LogWarning("Download file not found for {ProductName} version {Version}: {FilePath}",
				stateInfo.ProductName, stateInfo.CurrentVersion, stateInfo.FilePath);
			return false;
		}

		try
		{
			using var sha256 = SHA256.Create();
			using var stream = File.OpenRead(stateInfo.FilePath);
			var hashBytes = await sha256.ComputeHashAsync(stream);
			// Convert.ToHexString yields 64 uppercase hex characters for a SHA-256 hash, so the
			// case-insensitive comparison also accepts a lowercase expected checksum.
			var hash = Convert.ToHexString(hashBytes);

			var isValid = hash.Equals(stateInfo.ExpectedChecksum, StringComparison.OrdinalIgnoreCase);

			if (!isValid)
			{
				_logger.LogWarning("Hash mismatch for {ProductName} version {Version}: expected {Expected}, got {Actual}",
					stateInfo.ProductName, stateInfo.CurrentVersion, stateInfo.ExpectedChecksum, hash);
			}

			return isValid;
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to verify download integrity for {ProductName} version {Version}",
				stateInfo.ProductName, stateInfo.CurrentVersion);
			return false;
		}
	}

	/// <summary>
	/// Cleans up download file and state records for a product.
	/// </summary>
	public async Task CleanupDownloadAsync(string productName, PartialVersion currentVersion)
	{
		try
		{
			var stateInfo = await GetDownloadStateAsync(productName, currentVersion);

			if (stateInfo != null)
			{
				await RemoveDownloadStateAndFileAsync(stateInfo);
			}
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to cleanup download for {ProductName} version {Version}", productName, currentVersion);
		}
	}

	/// <summary>
	/// Deletes the downloaded file and converts the download state to an available update.
	/// </summary>
	public async Task ConvertToAvailableUpdateAsync(DownloadStateInfo state)
	{
		// Delete failures are only logged inside DeleteDownloadFile, so the state is saved even if
		// the file remains.
		DeleteDownloadFile(state.FilePath);

		state.State = DownloadState.AvailableUpdate;
		state.ErrorMessage = string.Empty;
		state.UpdatedAt = DateTimeOffset.UtcNow;

		// There is no catch here, so an exception from the save reaches the caller.
		await SaveDownloadStateAsync(state);

		_logger.LogInformation("Converted download to available update for {ProductName} version {Version}",
			state.ProductName, state.CurrentVersion);
	}

	/// <summary>
	/// Removes download file and state.
	/// </summary>
	public async Task RemoveDownloadStateAndFileAsync(DownloadStateInfo state)
	{
		// The file is deleted before the record is removed. RemoveDownloadStateAsync logs and
		// swallows its own failures, so this method completes and logs either way.
		DeleteDownloadFile(state.FilePath);

		await RemoveDownloadStateAsync(state.ProductName, state.CurrentVersion);

		_logger.LogInformation("Removed download state and file for {ProductName} version {Version}",
			state.ProductName, state.CurrentVersion);
	}

	internal void DeleteDownloadFile(string filePath)
	{
		// A null or empty path is skipped without logging.
		if (string.IsNullOrEmpty(filePath))
			return;

		try
		{
			if (File.Exists(filePath))
			{
				File.Delete(filePath);
				_logger.LogInformation("Deleted download file: {FilePath}", filePath);
			}
		}
		catch (Exception ex)
		{
			// Delete errors are logged as warnings and not rethrown, so callers continue.
			_logger.LogWarning(ex, "Failed to delete download file: {FilePath}", filePath);
		}
	}
}
