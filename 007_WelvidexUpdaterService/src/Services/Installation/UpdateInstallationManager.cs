/*
 * Installs a downloaded product update and keeps the download state and product registration in
 * step with the outcome. A call finds the downloaded installer, marks the download Installing, and
 * picks an MSI, MSP or EXE installer by file extension. It then runs that installer, and on
 * success marks the download Installed, cleans up the downloads and moves the registration to the
 * target version. A completion source guarded by a lock marks the running installation so other
 * callers can query or await it. InstallUpdateUnderLockAsync also requires the shared
 * InstallationLock before it delegates to InstallUpdateAsync.
 */
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Utilities;
using Welvidex.Updater.Service.Interfaces;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Service.Services.Operations;
using Welvidex.Updater.Service.Services.Registration;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services.Installation;
internal class UpdateInstallationManager
{
	private readonly ILogger<UpdateInstallationManager> _logger;
	private readonly IUpdateDownloadManager _downloadManager;
	private readonly DownloadStateManager _downloadStateManager;
	private readonly IProcessStarter _processStarter;
	private readonly ProductRegistryManager _registryManager;
	private readonly ProductRegistrationService _registrationService;

	/// <summary>
	/// Guards every read and write of _installationTcs and is never held across an await.
	/// </summary>
	private readonly object _installationLock = new();

	/// <summary>
	/// Holds the completion source of the installation in progress, or null when idle. It is set at
	/// the start of InstallUpdateAsync and cleared in that method's finally block.
	/// </summary>
	private TaskCompletionSource<bool>? _installationTcs;

	public ITranslator StringTranslatorCs { get; }

	internal bool IsInstalling
	{
		// Returns false when idle, and also in the short window after the source completes but
		// before the finally block clears it.
		get { lock (_installationLock) { return _installationTcs is not null && !_installationTcs.Task.IsCompleted; } }
	}

	public UpdateInstallationManager(
		ILogger<UpdateInstallationManager> logger,
		IUpdateDownloadManager downloadManager,
		DownloadStateManager downloadStateManager,
		IProcessStarter processStarter,
		ProductRegistryManager registryManager,
		ProductRegistrationService registrationService,
		ITranslator translator)
	{
		_logger = logger;
		_downloadManager = downloadManager;
		_downloadStateManager = downloadStateManager;
		_processStarter = processStarter;
		_registryManager = registryManager;
		_registrationService = registrationService;
		StringTranslatorCs = translator;
	}

	/// <summary>
	/// Lets a caller hold off until the current installation ends, and returns at once when none is
	/// running.
	/// </summary>
	internal async Task WaitForActiveInstallationAsync()
	{
		TaskCompletionSource<bool>? activeTcs;
		lock (_installationLock)
		{
			// The reference is copied under the lock and awaited outside it, because a lock
			// statement cannot contain an await.
			activeTcs = _installationTcs;
		}

		if (activeTcs is not null && !activeTcs.Task.IsCompleted)
		{
			_logger.LogInformation("Installation in progress, waiting for completion before proceeding.");
			// This await never throws, because the source is only completed through TrySetResult
			// with true or false, so a failed installation still releases waiters normally.
			await activeTcs.Task;
		}
	}

	public async Task<UpdateResult> InstallUpdateAsync(
		string productName,
		FullVersion currentVersion,
		FullVersion targetVersion,
		CancellationToken cancellationToken = default)
	{
		// RunContinuationsAsynchronously keeps the continuations of awaiting callers off the
		// thread that calls TrySetResult, so waiter code does not hold up this method's finally
		// block.
		var completionSource = new TaskCompletionSource<bool>(TaskCreationOptions.RunContinuationsAsynchronously);
		lock (_installationLock)
		{
			_installationTcs = completionSource;
		}

		try
		{
			var result = await InstallUpdateCoreAsync(productName, currentVersion, targetVersion, cancellationToken);
			completionSource.TrySetResult(result.Success);
			return result;
		}
		catch (Exception)
		{
			// Completes the source with false before rethrowing, so callers of
			// WaitForActiveInstallationAsync are not left pending.
			completionSource.TrySetResult(false);
			throw;
		}
		finally
		{
			lock (_installationLock)
			{
				// Clears the field only if it still points to this call's source, so a newer
				// installation that replaced it stays visible.
				if (ReferenceEquals(_installationTcs, completionSource))
				{
					_installationTcs = null;
				}
			}
		}
	}

	/// <summary>
	/// Goes through the lock path, which passes no cancellation token, so this installation cannot
	/// be cancelled.
	/// </summary>
	public Task<UpdateResult> InstallUpdateFromPendingAsync(PendingDownload pending) =>
		InstallUpdateUnderLockAsync(pending.productName, pending.currentVersion, pending.targetVersion);

	/// <summary>
	/// Installs a downloaded update once the shared installation lock is held; the caller releases the lock.
	/// </summary>
	public async Task<UpdateResult> InstallUpdateUnderLockAsync(string productName, FullVersion currentVersion, FullVersion targetVersion)
	{
		// A zero timeout means no waiting: if the lock has another holder, the call returns
		// LockNotAcquired at once and nothing is installed.
		if (!await InstallationLock.Instance.TryAcquireAsync(productName, TimeSpan.Zero))
		{
			_logger.LogWarning("Installation of {ProductName} not started: another installation holds the lock ({Holder})",
				productName, InstallationLock.Instance.Holder);
			return new UpdateResult
			{
				Success = false,
				Message = StringTranslatorCs.Translate("Another installation is in progress"),
				Status = Core.Enums.UpdateStatus.LockNotAcquired
			};
		}

		return await InstallUpdateAsync(productName, currentVersion, targetVersion);
	}

	/// <summary>
	/// Returns a result for each expected outcome instead of throwing; only an exception raised by
	/// a state update inside a catch block escapes to InstallUpdateAsync.
	/// </summary>
	private async Task<UpdateResult> InstallUpdateCoreAsync(
		string productName,
		FullVersion currentVersion,
		FullVersion targetVersion,
		CancellationToken cancellationToken)
	{
		_logger.LogInformation(
			"Starting update installation for {ProductName}: {CurrentVersion}",
			productName, currentVersion);

		try
		{
			var installerPath = await _downloadManager.GetDownloadedUpdatePathAsync(productName, currentVersion);

			// A missing file fails without touching the download state, unlike the later failure
			// paths.
			if (string.IsNullOrWhiteSpace(installerPath) || !File.Exists(installerPath))
			{
				var errorMessage = StringTranslatorCs.Translate("No downloaded update file found");

				return new UpdateResult
				{
					Success = false,
					Message = errorMessage,
					Status = Core.Enums.UpdateStatus.Failed
				};
			}

			// Set state to Installing before starting installation
			await _downloadStateManager.UpdateDownloadStateAsync(productName, currentVersion, Core.Enums.DownloadState.Installing);

			var installer = CreateInstaller(installerPath, productName);

			if (installer is null)
			{
				// The state reason is stored in English, while the returned message goes through
				// the translator.
				await _downloadStateManager.UpdateDownloadStateAsync(
					productName, currentVersion, Core.Enums.DownloadState.Failed, "No suitable installer was found for the downloaded file");

				var errorMessage = StringTranslatorCs.Translate("No suitable installer was found for the downloaded file");

				return new UpdateResult
				{
					Success = false,
					Message = errorMessage,
					Status = Core.Enums.UpdateStatus.Failed
				};
			}

			_logger.LogInformation("Installing update from {InstallerPath}", installerPath);

			// The installer's own result is returned unchanged on both success and failure.
			var installResult = await installer.InstallAsync(cancellationToken);

			if (installResult.Success)
			{
				await _downloadStateManager.UpdateDownloadStateAsync(productName, currentVersion, Core.Enums.DownloadState.Installed);

				// Cleanup after successful install
				await _downloadManager.CleanupDownloadsAsync(productName, currentVersion);

				_logger.LogInformation(
					"Update installation completed successfully for {ProductName} {CurrentVersion}",
					productName, currentVersion);
				// The returned bool is ignored, so a registration failure does not turn a
				// successful installation into a failed result.
				await UpdateRegistrationAfterInstallAsync(productName, currentVersion, targetVersion);
			}
			else
			{
				await _downloadStateManager.UpdateDownloadStateAsync(
					productName, currentVersion, Core.Enums.DownloadState.Failed,
					$"Installation failed: {installResult.Message}");

				_logger.LogError(
					"Update installation failed for {ProductName} {CurrentVersion}: {ErrorMessage}",
					productName, currentVersion, installResult.Message);
			}

			return installResult;
		}
		catch (OperationCanceledException)
		{
			_logger.LogInformation("Update installation was cancelled for {ProductName}", productName);
			// Cancellation sets the download back to Verified rather than Failed, and no cleanup
			// has run, so the downloaded file stays in place.
			await _downloadStateManager.UpdateDownloadStateAsync(productName, currentVersion, Core.Enums.DownloadState.Verified);

			var cancelErrorMessage = StringTranslatorCs.Translate("Installation was cancelled");

			return new UpdateResult
			{
				Success = false,
				Message = cancelErrorMessage,
				Status = Core.Enums.UpdateStatus.Cancelled
			};
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Error during update installation for {ProductName} {CurrentVersion}", productName, currentVersion);

			await _downloadStateManager.UpdateDownloadStateAsync(
				productName, currentVersion, Core.Enums.DownloadState.Failed, ex.Message);

			// For example, the translated text "Installation failed" and an exception message
			// "Access denied" give "Installation failed : Access denied".
			var errorMessage = $"{StringTranslatorCs.Translate("Installation failed")} : {ex.Message}";

			return new UpdateResult
			{
				Success = false,
				Message = errorMessage,
				Status = Core.Enums.UpdateStatus.Failed,
				ErrorException = ex
			};
		}
	}

	/// <summary>
	/// The self-updater component gets passive strategies and every other product gets interactive
	/// ones. The extension is lowercased first, so "Setup.EXE" maps to ExeInstaller.
	/// </summary>
	protected IUpdateInstaller? CreateInstaller(string filePath, string productName)
	{
		var extension = Path.GetExtension(filePath).ToLowerInvariant();

		// A path with no extension gives an empty string, which fails this check and yields null.
		if (!Path.HasExtension(extension))
			return null;

		if (productName == UpdaterConstants.SELF_UPDATER_COMPONENT_NAME)
		{
			// Any extension other than .msi, .msp or .exe falls through to null, which the caller
			// records as a failed download.
			return extension switch
			{
				".msi" => new MsiInstaller(filePath, _logger, _processStarter, StringTranslatorCs, MsiInstallationStrategy.Passive),
				".msp" => new MspInstaller(filePath, _logger, _processStarter, StringTranslatorCs, MsiInstallationStrategy.Passive),
				".exe" => new ExeInstaller(filePath, _logger, _processStarter, StringTranslatorCs, ExeInstallationStrategy.Passive),
				_ => null,
			};
		}

		return extension switch
		{
			".msi" => new MsiInstaller(filePath, _logger, _processStarter, StringTranslatorCs, MsiInstallationStrategy.Interactive),
			".exe" => new ExeInstaller(filePath, _logger, _processStarter, StringTranslatorCs, ExeInstallationStrategy.Interactive),
			".msp" => new MspInstaller(filePath, _logger, _processStarter, StringTranslatorCs, MsiInstallationStrategy.Interactive),
			_ => null
		};
	}

	/// <summary>
	/// Updates the product registration to reflect the new version after successful installation.
	/// </summary>
	internal async Task<bool> UpdateRegistrationAfterInstallAsync(string productName, FullVersion oldVersion, FullVersion newVersion)
	{
		// Any exception is logged and turned into false, so callers never see it thrown.
		try
		{
			_logger.LogInformation("Updating registration for {ProductName} from {OldVersion} to {NewVersion}",
				productName, oldVersion, newVersion);

			// Find registration with old version
			var registration = await _registryManager.GetRegisteredProductAsync(productName, oldVersion);

			// With no old-version entry there is nothing to move, so the method stops before
			// changing anything.
			if (registration is null)
			{
				_logger.LogWarning("No registration found for {ProductName} version {Version}",
					productName, oldVersion);
				return false;
			}

			// Check if new version is already registered (avoid duplicates)
			var newVersionRegistration = await _registryManager.GetRegisteredProductAsync(productName, newVersion);
			// An existing entry for the new version is removed first, so registering the moved
			// entry does not duplicate it.
			if (newVersionRegistration is not null &&
				newVersionRegistration.Version.ToString() == newVersion.ToString())
			{
				_logger.LogInformation("Product {ProductName} version {Version} is already registered, removing existing entry",
					productName, newVersion);
				await _registrationService.UnregisterAsync(productName, newVersion, true);
			}

			if (!string.IsNullOrEmpty(registration.AnchorFilePath))
			{
				// When the anchor file is gone, the old entry is dropped and the method returns
				// false, which leaves the product without a registration.
				if (!File.Exists(registration.AnchorFilePath))
				{
					_logger.LogWarning("Install location {InstallLocation} of {ProductName} does not exist, removing registration",
						registration.AnchorFilePath, productName);
					await _registrationService.UnregisterAsync(productName, oldVersion, true);
					return false;
				}

				var fileHash = await FileChecksumHelper.ComputeSha256ChecksumAsync(registration.AnchorFilePath);
				// A blank hash keeps the previous checksum, and the update goes on.
				if (string.IsNullOrWhiteSpace(fileHash))
				{
					_logger.LogWarning("Could not compute file hash for {InstallLocation}", registration.AnchorFilePath);
				}
				else
				{
					registration.AnchorFileChecksum = fileHash;
					_logger.LogDebug("Updated file hash for {ProductName}: {FileHash}", productName, fileHash);
				}
			}

			// The old entry is removed before the same registration object, now carrying the new
			// version and any refreshed checksum, is registered again.
			await _registrationService.UnregisterAsync(productName, oldVersion, true);

			registration.Version = newVersion;

			await _registryManager.RegisterProductAsync(registration);

			_logger.LogInformation("Successfully updated registration for {ProductName} to version {Version}", productName, newVersion);

			return true;
		}
		catch (Exception ex)
		{
			_logger.LogError(ex, "Error updating registration after installation for {ProductName} from {OldVersion} to {NewVersion}",
				productName, oldVersion, newVersion);
			return false;
		}
	}
}
