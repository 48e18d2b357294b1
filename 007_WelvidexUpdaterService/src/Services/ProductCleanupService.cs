/*
 * Finds product registrations whose installation has disappeared and removes everything kept for
 * them. CleanupObsoleteRegistrationsAsync loads all registrations, tests each with
 * IsRegistrationObsoleteAsync, prunes skip preferences against the surviving ones, then runs
 * CleanupProductAsync on each obsolete one. That method clears downloads, progress, preferences
 * and finally the registry entry. Errors are logged and swallowed: one product's failure does not
 * stop the others, and a failure in the overall pass returns 0.
 */
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Registration;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services;

internal class ProductCleanupService
{
	private readonly ILogger<ProductCleanupService>         _logger;
	private readonly ProductRegistryManager                 _registryManager;
	private readonly IUpdateDownloadManager                 _downloadManager;
	private readonly IUpdateSkipPreferenceManager           _skipPreferenceManager;
	private readonly IDownloadProgressTracker               _progressTracker;

	public ProductCleanupService(
		ILogger<ProductCleanupService>         logger,
		ProductRegistryManager                 registryManager,
		IUpdateDownloadManager                 downloadManager,
		IUpdateSkipPreferenceManager           skipPreferenceManager,
		IDownloadProgressTracker               progressTracker)
	{
		_logger                = logger;
		_registryManager       = registryManager;
		_downloadManager       = downloadManager;
		_skipPreferenceManager = skipPreferenceManager;
		_progressTracker       = progressTracker;
	}

	/// <summary>
	/// Returns true only when the anchor file's folder is missing, or when the folder exists, the
	/// version is valid and the anchor file itself is missing; an anchor path with no directory
	/// part, such as a bare file name, or an invalid version keeps the registration.
	/// </summary>
	public async Task<bool> IsRegistrationObsoleteAsync(ProductRegistration registration)
	{
		// Check if installation folder exists
		if (string.IsNullOrWhiteSpace(Path.GetDirectoryName(registration.AnchorFilePath)))
		{
			return false;
		}

		if (!Directory.Exists(Path.GetDirectoryName(registration.AnchorFilePath)))
		{
			_logger.LogInformation("Product {Name} installation folder does not exist: {Folder} - considering obsolete",
			                 registration.Name, Path.GetDirectoryName(registration.AnchorFilePath));
			return true;
		}

		if (!registration.Version.IsValid())
		{
			return false;
		}

		// Check if installer exists
		if (!await Task.Run(() => File.Exists(registration.AnchorFilePath)))
		{
			_logger.LogInformation("Product {Name} installer does not exist in folder: {Folder} - considering obsolete",
			                 registration.Name, Path.GetDirectoryName(registration.AnchorFilePath));
			return true;
		}

		return false;
	}

	public async Task<int> CleanupObsoleteRegistrationsAsync()
	{
		try
		{
			IEnumerable<ProductRegistration> allRegistrations = await _registryManager.GetRegisteredProductsAsync();
		List<ProductRegistration>        obsoleteProducts = [];

		foreach (ProductRegistration registration in allRegistrations)
		{
			if (await IsRegistrationObsoleteAsync(registration))
			{
				obsoleteProducts.Add(registration);
			}
		}

		// Skipped versions and deferrals that no registered product version needs any more
		await _skipPreferenceManager.CleanupObsoletePreferencesAsync(allRegistrations.Except(obsoleteProducts));

		// Preferences were already pruned above, so they are cleaned even when this early return
		// finds nothing obsolete.
		if (obsoleteProducts.Count == 0)
		{
			_logger.LogDebug("No obsolete product registrations found");
			return 0;
		}

		_logger.LogInformation("Found {Count} obsolete product registrations, cleaning up", obsoleteProducts.Count);

		foreach (ProductRegistration product in obsoleteProducts)
		{
			await CleanupProductAsync(product);
		}

		// The count includes products whose own cleanup failed, because CleanupProductAsync
		// catches and logs its errors instead of rethrowing.
		return obsoleteProducts.Count;
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to cleanup obsolete registrations");
			return 0;
		}
	}

	/// <summary>
	/// Unregistering comes last, so if an earlier step throws, the registration stays and a later
	/// pass finds it obsolete and retries.
	/// </summary>
	private async Task CleanupProductAsync(ProductRegistration product)
	{
		try
		{
			_logger.LogInformation("Cleaning up obsolete product: {Name} ({Guid})", product.Name, product.Version);

			// Cleanup downloads folder
			await _downloadManager.CleanupDownloadsAsync(product.Name, product.Version);

			// Clear progress
			_progressTracker.RemoveProgress(product.Name, product.Version);

			// Clear update preference
			await _skipPreferenceManager.RemoveAllPreferencesForProductAsync(product.Name, product.Version);

			// Unregister from registry
			await _registryManager.UnregisterProductAsync(product.Name, product.Version);

			_logger.LogInformation("Successfully cleaned up obsolete product: {Name} ({Guid})", product.Name, product.Version);
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Failed to cleanup obsolete product: {Name} ({Guid})", product.Name, product.Version);
		}
	}
}
