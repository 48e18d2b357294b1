/*
 * Registers and unregisters products for update monitoring, keyed by product name and version. A
 * registration is validated, the SHA-256 checksum of its anchor file is stored on it, and unless
 * forced a guard compares it with existing entries that have the same name and normalized anchor
 * path. The guard may keep an existing entry, replace one in place and drop any extra duplicates.
 * Successful registration results pass through OnRegisterResult, which starts a self-update check
 * and, unless the result sets SelfUpdateInProgress, calls the optional callback given to
 * SetUpdateCheckTrigger. Unregistration is refused while the stored anchor file still matches its
 * checksum, unless forced; otherwise CleanupAsync clears downloads, progress and skip preferences
 * before the registry entry is removed.
 */
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Utilities;
using Welvidex.Updater.Service.Services.Downloads;
using Welvidex.Updater.Translations;
using Welvidex.Updater.Service.Utilities;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services.Registration;

/// <summary>
/// Manages product registration and unregistration with the updater service,
/// performing version conflict resolution, input validation, and
/// cleanup coordination.
/// </summary>
internal class ProductRegistrationService
{
    /// <summary>Gets the string translator used for localized messages.</summary>
    private ITranslator StringTranslatorCs { get; }

    private readonly ILogger<ProductRegistrationService> _logger;
    private readonly ProductRegistryManager _registryManager;
    private readonly IUpdateDownloadManager _downloadManager;
    private readonly IUpdateSkipPreferenceManager _skipPreferenceManager;
    private readonly IDownloadProgressTracker _progressTracker;
    private readonly ISelfUpdateNotifier _selfUpdateNotifier;
    /// <summary>
    /// Used only in ValidateRegistrationInput on the incoming anchor path; the guard never
    /// re-verifies the signatures of existing registrations.
    /// </summary>
    private readonly IInstallerSignatureVerifier _signatureVerifier;
    /// <summary>
    /// Stays null until SetUpdateCheckTrigger is called, and it is invoked with the
    /// null-conditional operator, so registration still works with no callback.
    /// </summary>
    private Action<ProductRegistration>? _triggerUpdateCheck;

    /// <summary>
    /// Initializes a new instance of <see cref="ProductRegistrationService"/>.
    /// </summary>
    /// <param name="logger">Logger instance.</param>
    /// <param name="registryManager">Product registry manager.</param>
    /// <param name="downloadManager">Download manager for cleaning up downloaded installers.</param>
    /// <param name="skipPreferenceManager">Skip preference manager for cleaning up skip records.</param>
    /// <param name="progressTracker">Download progress tracker for clearing ephemeral progress state.</param>
    /// <param name="translator">Translator for localized responses.</param>
    public ProductRegistrationService(
        ILogger<ProductRegistrationService> logger,
        ProductRegistryManager registryManager,
        IUpdateDownloadManager downloadManager,
        IUpdateSkipPreferenceManager skipPreferenceManager,
        IDownloadProgressTracker progressTracker,
        ITranslator translator,
        ISelfUpdateNotifier selfUpdateNotifier,
        IInstallerSignatureVerifier signatureVerifier)
    {
        // Only stores the dependencies; none of them is checked for null here, so a missing one
        // fails later when first used.
        _logger = logger;
        _registryManager = registryManager;
        _downloadManager = downloadManager;
        _skipPreferenceManager = skipPreferenceManager;
        _progressTracker = progressTracker;
        StringTranslatorCs = translator;
        _selfUpdateNotifier = selfUpdateNotifier;
        _signatureVerifier = signatureVerifier;
    }

    /// <summary>
    /// Sets the callback invoked after a successful registration to trigger an immediate update
    /// check. Registered by the AutoUpdateService after its constructor completes.
    /// </summary>
    internal void SetUpdateCheckTrigger(Action<ProductRegistration> trigger) =>
        _triggerUpdateCheck = trigger;

    // ========================================================================
    // Registration
    // ========================================================================

    /// <summary>
    /// Registers a product for automatic update monitoring, performing version conflict detection
    /// and resolution before persisting the registration.
    /// </summary>
    /// <param name="registration">Product registration details.</param>
    /// <param name="force">When <c>true</c>, bypasses version conflict checks.</param>
    /// <returns>An <see cref="UpdateResult"/> indicating success or failure.</returns>
    public async Task<UpdateResult> RegisterAsync(ProductRegistration registration, bool force = false)
    {
        // Validation runs before the try block, so an exception thrown by a validator or by the
        // signature check reaches the caller instead of becoming a failed UpdateResult.
        var inputError = ValidateRegistrationInput(registration);
        if (inputError is not null) return inputError;

        try
        {
            _logger.LogInformation("[Service] Registering {Product} version {Version}.", registration.Name, registration.Version);

            // A null or empty checksum is taken to mean the anchor file could not be read, and the
            // registration is refused before the registry is touched.
            var anchorChecksum = await FileChecksumHelper.ComputeSha256ChecksumAsync(registration.AnchorFilePath);
            if (string.IsNullOrEmpty(anchorChecksum))
            {
                _logger.LogError("[Service] Rejecting registration: no anchor checksum could be computed from the anchor file '{Url}'.",
                    registration.AnchorFilePath);
                var anchorMsg = string.Empty;
                // Each localized message is built from a header key and a body key and returned
                // through the out parameter; the same pattern is used for every result message in
                // this class.
                StringTranslatorCs.GetMessage("UpdateMsg_Reg_FailedHeader", "UpdateMsg_Reg_AnchorPathError", 100, out anchorMsg);
                return new UpdateResult { Success = false, Message = anchorMsg, Status = UpdateStatus.Failed };
            }

            // The checksum must be on the incoming object before the guard runs, because the guard
            // compares it with the stored checksums of existing entries; it is also what gets
            // persisted.
            registration.AnchorFileChecksum = anchorChecksum;

            // With force the guard is skipped entirely, so existing entries with the same name and
            // path are neither merged nor removed before RegisterProductAsync adds the new one.
            if (!force)
            {
                var guardResult = await ApplyRegistrationGuardAsync(registration);
                // Every guard outcome (kept newer, identical, replaced in place) goes through
                // OnRegisterResult, so the same triggers apply as for a fresh registration.
                if (guardResult is not null) return OnRegisterResult(guardResult, registration);
            }

            // Reached only when forced or when the guard found no matching entry and returned
            // null.
            await _registryManager.RegisterProductAsync(registration);
            _logger.LogInformation("[Service] {Product} v{Version} registered.", registration.Name, registration.Version);

            var registerHeader = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_RegisteredHeader", "UpdateMsg_Reg_ProductRegistered", 100, out registerHeader);
            return OnRegisterResult(new UpdateResult { Success = true, Message = registerHeader, Status = UpdateStatus.UpToDate }, registration);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[Service] Error registering {Product}.", registration.Name);
            // The raw exception message is returned untranslated, and no update checks are
            // triggered for a failure.
            return new UpdateResult { Success = false, Message = ex.Message, Status = UpdateStatus.Failed, ErrorException = ex };
        }
    }

    /// <summary>
    /// Failures pass through unchanged. On success the self-update check always fires, but the
    /// product check is skipped when SelfUpdateInProgress is set; for example, an identical
    /// re-registration triggers only the self-update check, while an in-place replacement triggers
    /// both.
    /// </summary>
    private UpdateResult OnRegisterResult(UpdateResult result, ProductRegistration registration)
    {
        if (result.Success)
        {
            _selfUpdateNotifier.TriggerSelfUpdateCheck();

            if (!result.SelfUpdateInProgress)
                _triggerUpdateCheck?.Invoke(registration);
        }
        return result;
    }

    /// <summary>
    /// Validates that the registration object has all mandatory fields populated.
    /// </summary>
    private UpdateResult? ValidateRegistrationInput(ProductRegistration registration)
    {
        // The checks run in a fixed order (fields, empty path, allowed source, signature), and the
        // first one that fails supplies the result.
        if (string.IsNullOrEmpty(registration.Name) || registration.Version == null || !registration.Version.IsValid())
        {
            var errorMsg = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_MissingFieldsHeader", "UpdateMsg_Reg_MissingFieldsError", 100, out errorMsg);
            return new UpdateResult { Success = false, Message = errorMsg, Status = UpdateStatus.Failed };
        }

        if (string.IsNullOrEmpty(registration.AnchorFilePath))
        {
            _logger.LogError("[Service] Rejecting registration for {Product}: AnchorFilePath is empty. Only signed anchor files are supported.",
                registration.Name);
            var feedUrlMsg = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_FeedUrlHeader", "UpdateMsg_Reg_FeedUrlError", 100, out feedUrlMsg);
            return new UpdateResult { Success = false, Message = feedUrlMsg, Status = UpdateStatus.Failed };
        }

        // The source check comes before the signature check, so the verifier is only given paths
        // that IsAllowedSource accepted.
        if (!UrlValidator.IsAllowedSource(registration.AnchorFilePath))
        {
            _logger.LogError("[Service] Rejecting registration: AnchorFilePath '{Url}' hostname not in trusted list.",
                registration.AnchorFilePath);
            var hostMsg = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_FeedUrlHeader", "UpdateMsg_Reg_FeedUrlHost", 100, out hostMsg);
            return new UpdateResult { Success = false, Message = hostMsg, Status = UpdateStatus.Failed };
        }

        if (!_signatureVerifier.VerifySignature(registration.AnchorFilePath))
        {
            _logger.LogError("[Service] Rejecting registration: AnchorFilePath '{Url}' failed Authenticode signature verification.",
                registration.AnchorFilePath);
            var sigMsg = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_FeedUrlHeader", "UpdateMsg_Reg_FeedSignatureError", 100, out sigMsg);
            return new UpdateResult { Success = false, Message = sigMsg, Status = UpdateStatus.Failed };
        }

        return null;
    }

    /// <summary>
    /// Validates that the unregister request has the mandatory fields populated.
    /// </summary>
    private UpdateResult? ValidateUnregisterInput(string productName, PartialVersion? version)
    {
        // Reuses the registration's missing-fields message keys, so both requests report the same
        // error text.
        if (string.IsNullOrEmpty(productName) || version == null || !version.IsValid())
        {
            var errorMsg = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_MissingFieldsHeader", "UpdateMsg_Reg_MissingFieldsError", 100, out errorMsg);
            return new UpdateResult { Success = false, Message = errorMsg, Status = UpdateStatus.Failed };
        }

        return null;
    }

    /// <summary>
    /// Applies registration guard logic: compares incoming version against existing registrations
    /// for the same product and feed. Returns an UpdateResult if the registration was resolved
    /// here, or null if registration should proceed.
    /// </summary>
    private async Task<UpdateResult?> ApplyRegistrationGuardAsync(ProductRegistration registration)
    {
        // The guard reads every registration and filters them in memory.
        var existingRegistrations = await _registryManager.GetRegisteredProductsAsync();
        // Both sides are normalized and then compared ignoring case, so anchor paths that
        // normalize to the same text count as one feed.
        var normalizedIncomingPath = CommonUtils.NormalizeInstallerPath(registration.AnchorFilePath);

        var relevantRegistrations = existingRegistrations
            .Where(p =>
                string.Equals(p.Name, registration.Name, StringComparison.OrdinalIgnoreCase) &&
                string.Equals(CommonUtils.NormalizeInstallerPath(p.AnchorFilePath), normalizedIncomingPath, StringComparison.OrdinalIgnoreCase))
            .ToList();

        var updatedInPlace = false;
        // Matches are processed in list order: the first one that does not end the method is
        // rewritten in place, and any later ones are deleted.
        foreach (var existing in relevantRegistrations)
        {
            // An existing newer version wins only if its anchor path is allowed and its current
            // file checksum still equals the stored one. Otherwise control falls through to
            // replacement; for example, a stored 2.0 whose anchor file changed is overwritten in
            // place by an incoming 1.5.
            if (existing.Version.CompareTo(registration.Version) > 0)
            {
                if (UrlValidator.IsAllowedSource(existing.AnchorFilePath))
                {
                    var currentAnchorChecksum = await FileChecksumHelper.ComputeSha256ChecksumAsync(existing.AnchorFilePath);
                    if (CommonUtils.EqualsOrDefault(currentAnchorChecksum, existing.AnchorFileChecksum))
                    {
                        _logger.LogInformation("[Service] {Product}: Incoming v{Incoming} is older than registered v{Existing}. Keeping existing registration.",
                            registration.Name, registration.Version, existing.Version);
                        var newerMsg = string.Empty;
                        StringTranslatorCs.GetMessage("UpdateMsg_Reg_AlreadyRegisteredHeader", "UpdateMsg_Reg_NewerVersionRegistered", 100, out newerMsg);
                        // SelfUpdateInProgress makes OnRegisterResult skip the product update
                        // check while still firing the self-update check.
                        return new UpdateResult { Success = true, Message = newerMsg, Status = UpdateStatus.UpToDate, SelfUpdateInProgress = true };
                    }

                    _logger.LogInformation("[Service] Anchor file for v{Existing} of {Product} is gone. Existing version was uninstalled.",
                        existing.Version, registration.Name);
                }
                else
                {
                    _logger.LogInformation("[Service] Registered v{Existing} of {Product} has an untrusted AnchorFilePath. Skipping anchor check.",
                        existing.Version, registration.Name);
                }
            }

            // Equal versions with a different checksum do not match here, so that entry is
            // replaced in place instead.
            if (existing.Version.CompareTo(registration.Version) == 0 &&
                CommonUtils.EqualsOrDefault(existing.AnchorFileChecksum, registration.AnchorFileChecksum))
            {
                _logger.LogInformation("[Service] {Product} v{Version}: Identical registration with same path already exists. Reporting success without changes.",
                    registration.Name, registration.Version);
                var upToDateMsg = string.Empty;
                StringTranslatorCs.GetMessage("UpdateMsg_Reg_AlreadyRegisteredHeader", "UpdateMsg_Reg_AlreadyRegistered", 100, out upToDateMsg);
                return new UpdateResult { Success = true, Message = upToDateMsg, Status = UpdateStatus.UpToDate, SelfUpdateInProgress = true };
            }

            // The flag makes sure only one existing entry is rewritten, so the registry ends with
            // a single entry for this name and path.
            if (!updatedInPlace)
            {
                _logger.LogInformation("[Service] {Product}: Replacing registered v{Existing} with v{Incoming} in place (feed {Url}).",
                    registration.Name, existing.Version, registration.Version, registration.AnchorFilePath);
                await UpdateInPlaceAsync(existing, registration);
                updatedInPlace = true;
            }
            else
            {
                _logger.LogInformation("[Service] {Product}: Removing duplicate registration v{Existing} (feed {Url}).",
                    registration.Name, existing.Version, registration.AnchorFilePath);
                // Cleanup runs before removal because downloads, progress and skip preferences are
                // keyed by the removed entry's name and version.
                await CleanupAsync(existing.Name, existing.Version);
                await _registryManager.UnregisterProductAsync(existing.Name, existing.Version);
            }
        }

        // The in-place result leaves SelfUpdateInProgress unset, so OnRegisterResult also starts
        // the product update check for the new version.
        if (updatedInPlace)
        {
            var updateHeader = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_RegisteredHeader", "UpdateMsg_Reg_InPlaceUpdate", 100, out updateHeader);
            return new UpdateResult { Success = true, Message = updateHeader, Status = UpdateStatus.UpToDate };
        }

        // Null means no entry shares the name and normalized path, and RegisterAsync then adds the
        // registration as new.
        return null;
    }

    // ========================================================================
    // In-Place Update of an Existing Registration
    // ========================================================================

    private async Task UpdateInPlaceAsync(ProductRegistration existing, ProductRegistration incoming)
    {
        // Clears artifacts keyed by the old name and version before the entry takes the incoming
        // version, since they could no longer be found by that key afterwards.
        await CleanupAsync(existing.Name, existing.Version);

        // Resetting both timestamps to MinValue means the rewritten entry carries none of the old
        // version's check history.
        incoming.LastChecked = DateTimeOffset.MinValue;
        incoming.LastFailedCheck = DateTimeOffset.MinValue;

        // The entry is found by the existing name and version, and its contents are replaced with
        // the incoming registration.
        await _registryManager.UpdateRegistrationVersionAsync(existing.Name, existing.Version, incoming);
    }

    // ========================================================================
    // Unregistration
    // ========================================================================

    /// <summary>
    /// Unregisters a product from automatic update monitoring based on its name and partial version key.
    /// While the product's anchor file is still installed, the registration is kept
    /// unless <paramref name="force"/> is true.
    /// </summary>
    /// <param name="productName">Product logical installation name.</param>
    /// <param name="version">Product semantic version for uniqueness identification.</param>
    /// <param name="force">When true, bypasses the installed-product check.</param>
    /// <returns>An <see cref="UpdateResult"/> indicating success or failure.</returns>
    public async Task<UpdateResult> UnregisterAsync(string productName, PartialVersion version, bool force = false)
    {
        var inputError = ValidateUnregisterInput(productName, version);
        if (inputError is not null) return inputError;

        try
        {
            _logger.LogInformation("[Service] Unregistering {Product} version {Version}.", productName, version);

            // The lookup uses the exact name and version key, unlike the registration guard, which
            // matches on name and anchor path.
            var existing = await _registryManager.GetRegisteredProductAsync(productName, version);
            if (existing is null)
            {
                _logger.LogError("[Service] {Product} v{Version} is not registered.", productName, version);
                var noOpMessage = string.Empty;
                StringTranslatorCs.GetMessage("UpdateMsg_Reg_UnregisteredHeader", "UpdateMsg_Reg_NothingToUnregister", 100, out noOpMessage);
                // An unknown product is reported as a failure, not as a no-op success.
                return new UpdateResult { Success = false, Message = noOpMessage, Status = UpdateStatus.Failed };
            }

            // While the product is still installed, keep the registration unless forced.
            if (!force && IsAnchorFileStillInstalled(existing))
            {
                // Refusal still counts as success, with SelfUpdateInProgress set, and a
                // self-update check is started before returning.
                _logger.LogInformation("[Service] {Product} v{Version} is still installed (feed {Url}). Keeping registration.",
                    productName, version, existing.AnchorFilePath);
                var stillInstalledMsg = string.Empty;
                StringTranslatorCs.GetMessage("UpdateMsg_Reg_UnregisterBlockedHeader", "UpdateMsg_Reg_ProductStillInstalled", 100, out stillInstalledMsg);
                _selfUpdateNotifier.TriggerSelfUpdateCheck();
                return new UpdateResult { Success = true, Message = stillInstalledMsg, Status = UpdateStatus.UpToDate, SelfUpdateInProgress = true };
            }

            // Cleanup must come before removal so that the artifacts keyed by this name and
            // version are cleared while the entry still exists.
            await CleanupAsync(productName, version);
            await _registryManager.UnregisterProductAsync(productName, version);
            _logger.LogInformation("[Service] {Product} v{Version} unregistered.", productName, version);

            var unregisterHeader = string.Empty;
            StringTranslatorCs.GetMessage("UpdateMsg_Reg_UnregisteredHeader", "UpdateMsg_Reg_ProductUnregistered", 100, out unregisterHeader);

            // Only the self-update check fires here; the product callback is never used on
            // unregistration.
            _selfUpdateNotifier.TriggerSelfUpdateCheck();
            return new UpdateResult { Success = true, Message = unregisterHeader, Status = UpdateStatus.UpToDate };
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[Service] Error unregistering {Product} v{Version}.", productName, version);
            return new UpdateResult { Success = false, Message = ex.Message, Status = UpdateStatus.Failed, ErrorException = ex };
        }
    }

    // ========================================================================
    // Cleanup (shared by Unregister and registration override)
    // ========================================================================

    private async Task CleanupAsync(string name, PartialVersion version)
    {
        // The steps run in sequence: downloads, then in-memory progress, then skip preferences. An
        // exception in one step stops the later ones and reaches the caller's catch block.
        await _downloadManager.CleanupDownloadsAsync(name, version);

        _progressTracker.RemoveProgress(name, version);

        await _skipPreferenceManager.RemoveAllPreferencesForProductAsync(name, version);
    }

    // ========================================================================
    // Helpers
    // ========================================================================

    private bool IsAnchorFileStillInstalled(ProductRegistration registration)
    {
        // Returns true only when the path is non-empty, the source is allowed, a checksum is
        // stored and the file still matches it; every other case, including an exception, counts
        // as not installed and lets unregistration proceed.
        if (string.IsNullOrEmpty(registration.AnchorFilePath))
        {
            return false;
        }

        if (!UrlValidator.IsAllowedSource(registration.AnchorFilePath))
        {
            _logger.LogInformation("[Service] {Product}: Rejecting anchor check — AnchorFilePath must be a local file.",
                registration.AnchorFilePath);
            return false;
        }

        if (string.IsNullOrEmpty(registration.AnchorFileChecksum))
        {
            _logger.LogInformation("[Service] {Product}: AnchorFileChecksum is empty. Cannot verify product installation.",
                registration.AnchorFilePath);
            return false;
        }

        try
        {
            // The asynchronous check is waited on synchronously with GetAwaiter().GetResult(),
            // which rethrows the original exception rather than an AggregateException, so the
            // catch below receives it directly.
            var anchorExists = FileChecksumHelper.ValidateChecksumAsync(
                registration.AnchorFilePath, registration.AnchorFileChecksum).GetAwaiter().GetResult();
            if (anchorExists)
            {
                _logger.LogInformation("[Service] {Product}: Anchor file confirmed present.",
                    registration.AnchorFilePath);
                return true;
            }
            _logger.LogInformation("[Service] {Product}: Anchor file not found.", registration.AnchorFilePath);
            return false;
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "[Service] {Product}: Error checking anchor file. Treating as not installed.",
                registration.AnchorFilePath);
            return false;
        }
    }
}
