/*
 * Downloads product update packages into a local folder with resume, throttling, timeouts and
 * integrity checks, and keeps a stored download state per product and current version in step with
 * the files on disk. DownloadUpdateAsync registers each run in a concurrent map of active
 * downloads and reuses a recorded verified result when there is one. Otherwise it appends to a
 * partial file through FileDownloader, checks the file's SHA-256 against the expected checksum and
 * moves it to its final name. The cleanup and cancel methods find a run in that same map by a key
 * built from product and version, cancel its token and wait for its completion signal. The
 * throttle limit is shared mutable state: it is loaded at construction, updated by settings-change
 * events and handed to the downloader as a callback.
 */
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Configuration;
using Welvidex.Updater.Service.Data;
using Welvidex.Updater.Service.Utilities;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Net.Sockets;
using System.Security.Cryptography;
using Microsoft.Extensions.Http;

namespace Welvidex.Updater.Service.Services.Downloads;

/// <summary>
/// Coordinates the stored download state, the progress tracker and FileDownloader for each update
/// download, and tracks which downloads are currently running.
/// </summary>
internal class UpdateDownloadManager : IUpdateDownloadManager
{
    private readonly ILogger<UpdateDownloadManager> _logger;
    private readonly ILogger<FileDownloader> _fileDownloaderLogger;
    private readonly string _downloadsPath;
    private readonly DownloadStateManager _downloadStateManager;
    private readonly IHttpClientFactory _httpClientFactory;
    private readonly DownloadProgressTracker _progressTracker;
    /// <summary>
    /// Wraps the settings provider so that the throttle initialisation reads settings the same way
    /// on each call.
    /// </summary>
    private readonly Func<Task<UserSettings>> _getSettingsAsync;
    private readonly IInstallerSignatureVerifier _signatureVerifier;
    /// <summary>
    /// Connect timeout handed to every download call; it defaults to 30 seconds when the
    /// constructor gets null.
    /// </summary>
    private readonly TimeSpan _connectTimeout;
    private readonly TimeSpan? _readTimeout;
    private readonly TimeSpan? _totalTimeoutOverride;
    private readonly int _maxRetries;
    private readonly TimeSpan _retryBaseDelay;
    
    /// <summary>
    /// Bytes-per-second limit taken from user settings. It stays null until the initial load
    /// finishes, and is set back to null if that load fails. The settings event writes it, and the
    /// download callback and the timeout calculation read it.
    /// </summary>
    private long? _currentMaxDownloadBytesPerSecond;
    /// <summary>
    /// Running downloads keyed by GetDownloadCancellationKey. TryAdd rejects a second run under the
    /// same key, so at most one download per product and version is active at a time.
    /// </summary>
    private readonly ConcurrentDictionary<string, ActiveDownloadEntry> _activeDownloads = new();

    public ITranslator StringTranslatorCs { get; }

    public UpdateDownloadManager(
        ILogger<UpdateDownloadManager> logger,
        DownloadStateManager downloadStateManager,
        IHttpClientFactory httpClientFactory,
        DownloadProgressTracker progressTracker,
        IUserSettingsProvider settingsProvider,
        ITranslator translator,
        IInstallerSignatureVerifier signatureVerifier,
        TimeSpan? connectTimeout = null,
        TimeSpan? readTimeout = null,
        TimeSpan? totalTimeoutOverride = null,
        int? maxRetries = null,
        TimeSpan? retryBaseDelay = null,
        ILogger<FileDownloader>? fileDownloaderLogger = null,
        string? downloadsPath = null)
    {
        _logger = logger;
        _fileDownloaderLogger = fileDownloaderLogger;
        _downloadStateManager = downloadStateManager;
        _httpClientFactory = httpClientFactory;
        _progressTracker = progressTracker;
        _getSettingsAsync = () => settingsProvider.GetSettingsAsync();
        // With no explicit path, downloads go into a "Downloads" folder next to the product
        // storage database file.
        _downloadsPath = downloadsPath ?? Path.Combine(Path.GetDirectoryName(ProductStorageDatabasePathProvider.GetDatabasePath())!, "Downloads");
        this.StringTranslatorCs = translator;
        _signatureVerifier = signatureVerifier;
        _connectTimeout = connectTimeout ?? TimeSpan.FromSeconds(30);
        _readTimeout = readTimeout;
        _totalTimeoutOverride = totalTimeoutOverride;
        // When the constructor gets null, it allows 5 retries with a 5 second base delay, and both
        // values pass straight to each FileDownloader.
        _maxRetries = maxRetries ?? 5;
        _retryBaseDelay = retryBaseDelay ?? TimeSpan.FromSeconds(5);

        // Subscribes before the initial load starts. A settings change that arrives first is
        // applied by the event, and the load that finishes later can overwrite it with the value
        // it read.
        settingsProvider.SettingsChanged += OnSettingsChanged;
        // Started without awaiting so the constructor stays synchronous. Downloads that begin
        // before it completes see a null limit.
        _ = InitializeThrottleSettingAsync();
        
        // CreateDirectory does nothing when the folder already exists, so constructing the manager
        // again is harmless.
        Directory.CreateDirectory(_downloadsPath);
    }

    private async Task InitializeThrottleSettingAsync()
    {
        try
        {
            var settings = await _getSettingsAsync();
            _currentMaxDownloadBytesPerSecond = settings.MaxDownloadBytesPerSecond;
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 60215));
            _currentMaxDownloadBytesPerSecond = null;
        }
    }

    /// <summary>
    /// Applies only a real change of the limit, logging the old and new values. A null value is
    /// logged with a fixed placeholder text.
    /// </summary>
    private void OnSettingsChanged(object? sender, UserSettings settings)
    {
        if (_currentMaxDownloadBytesPerSecond == settings.MaxDownloadBytesPerSecond)
            return;

        var oldValue = _currentMaxDownloadBytesPerSecond;
        _currentMaxDownloadBytesPerSecond = settings.MaxDownloadBytesPerSecond;
        _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 60271), oldValue?.ToString() ?? EmbeddedStringDecoder.DecodeString("", 58749), _currentMaxDownloadBytesPerSecond?.ToString() ?? EmbeddedStringDecoder.DecodeString("", 58749));
    }

    public async Task<UpdateResult> DownloadUpdateAsync(UpdateInfo updateInfo, FullVersion currentVersion,
        UpdateStrategy updateStrategy, IProgress<Core.Models.DownloadProgress>? progress = null)
    {
        // The same key is used by CleanupDownloadsAsync and CancelActiveDownloadAsync to find and
        // cancel this run.
        var cancellationKey = GetDownloadCancellationKey(updateInfo.ProductName, updateInfo.Version);

        var cts = new CancellationTokenSource();
        var completion = new TaskCompletionSource();
        var activeEntry = new ActiveDownloadEntry(cts, completion);
        // A second call for the same product and version while one is running returns an error at
        // once and leaves the running entry untouched.
        if (!_activeDownloads.TryAdd(cancellationKey, activeEntry))
        {
            return UpdateResult.WithError(EmbeddedStringDecoder.DecodeString("", 61615));
        }
        
        _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 59202), EmbeddedStringDecoder.DecodeString("", 60772), cancellationKey, await GetDownloadedUpdatePathAsync(updateInfo.ProductName, currentVersion));

        string? downloadPath = null;
        string? tempPath = null;
        string? finalPath = null;
        int lastProgressPercentage = 0;
        FileDownloader? downloader = null;
        Stopwatch? speedStopwatch = null;
        long lastSpeedCheckBytes = 0;

        try
        {
            var currentDownload = await _downloadStateManager.GetDownloadStateAsync(updateInfo.ProductName, currentVersion);
            // A download already recorded as Verified returns its stored path without fetching or
            // hashing again.
            if (currentDownload?.State == DownloadState.Verified && currentDownload.FilePath is not null)
            {
                return UpdateResult.WithSuccess(currentDownload.FilePath);
            }
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58852));

            var fileName = updateInfo.PackageName ?? EmbeddedStringDecoder.DecodeString("", 59978);
            downloadPath = GetDownloadPath(updateInfo.ProductName, updateInfo.Version, fileName);
            tempPath = downloadPath + EmbeddedStringDecoder.DecodeString("", 60460);
            finalPath = downloadPath;
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 57169), downloadPath);

            // A new state record is created and marked Downloading only when none exists. An
            // existing record, for example from an interrupted run, keeps its current state.
            if (currentDownload is null)
            {
                await _downloadStateManager.SaveDownloadStateAsync(
                    DownloadStateInfo.FromUpdateInfo(updateInfo, currentVersion, downloadPath));
                await _downloadStateManager.UpdateDownloadStateAsync(updateInfo.ProductName, currentVersion, DownloadState.Downloading);
                _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58100));
            }

            long totalBytes = 0;
            var progressInfo = new Core.Models.DownloadProgress();

            var currentState = await _downloadStateManager.GetDownloadStateAsync(updateInfo.ProductName, currentVersion);
            long existingLength = 0;
            // Resume point: bytes already in the partial file count as received, but only when a
            // state record exists. A partial file with no record still has its bytes, because the
            // stream below appends to it.
            if (currentState != null && !string.IsNullOrEmpty(tempPath) && File.Exists(tempPath))
            {
                var fileInfo = new FileInfo(tempPath);
                existingLength = fileInfo.Length;
                _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 60371), existingLength, tempPath);
            }
            progressInfo.BytesReceived = existingLength;

            using var linkedCts = CancellationTokenSource.CreateLinkedTokenSource(cts.Token);
            // This 10-minute limit covers only the size request through combinedToken. The
            // transfer itself uses the timeout computed from the size.
            using var timeoutCts = new CancellationTokenSource(TimeSpan.FromMinutes(10));
            var combinedToken = CancellationTokenSource.CreateLinkedTokenSource(timeoutCts.Token, linkedCts.Token);
            lastSpeedCheckBytes = existingLength;

            downloader = new FileDownloader(_httpClientFactory.CreateClient(WebApiClientOptions.HttpClientDownloadName),
            readTimeout: _readTimeout,
            maxRetries: _maxRetries,
            retryBaseDelay: _retryBaseDelay,
            logger: _fileDownloaderLogger);

            speedStopwatch = Stopwatch.StartNew();
            // The returned size drives both the skip decision and the timeout. A value of 0 or
            // less is treated as an unknown size.
            totalBytes = await downloader.GetDownloadedFileSizeAsync(updateInfo.DownloadURL!, combinedToken.Token);

            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 59214), updateInfo.DownloadURL, totalBytes);

            var downloadTimeout = CalculateDownloadTimeout(totalBytes);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 62855), downloadTimeout);
            using var downloadTimeoutCts = new CancellationTokenSource(TimeSpan.FromSeconds(downloadTimeout));
            // The transfer is bound to the caller-cancellable source and the size-based timeout,
            // so either one stops it.
            using var downloadCombinedToken = CancellationTokenSource.CreateLinkedTokenSource(linkedCts.Token, downloadTimeoutCts.Token);

            // A file already holding every byte has nothing left to fetch (the server would answer 416): it goes
            // straight to the checksum check.
            if (totalBytes <= 0 || existingLength < totalBytes)
            {
                await SaveContentWithResumeAsync(updateInfo.DownloadURL!, tempPath, totalBytes,
                    updateInfo.ProductName, currentVersion, progress, downloader, downloadCombinedToken.Token);
            }

            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58933), tempPath);

            // The hash is always computed over the partial file, whether it was just fetched or
            // was already complete.
            if (!await VerifyFileIntegrityAsync(tempPath, updateInfo.DownloadURLShaChecksum!))
            {
                _logger.LogError(EmbeddedStringDecoder.DecodeString("", 58163), tempPath);
                
                if (File.Exists(tempPath))
                {
                    File.Delete(tempPath);
                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 62814), tempPath);
                }

                // After a checksum mismatch, a file already at the final path is moved into the
                // partial file's place. It is then checked with the installer signature verifier
                // instead of the checksum.
                if (File.Exists(downloadPath))
                {
                    File.Move(downloadPath, tempPath);
                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 60756), downloadPath, tempPath);
                }

                try
                {
                    // A failed signature check is turned into an exception so that it reaches the
                    // same catch as a verifier error, and there the partial file is deleted.
                    if (!_signatureVerifier.VerifySignature(tempPath)) throw new InvalidDataException(tempPath);

                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 60511));
                    await _downloadStateManager.UpdateDownloadStateAsync(updateInfo.ProductName, currentVersion, DownloadState.Verified);
                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 59322), tempPath);

                    progress?.Report(new Core.Models.DownloadProgress
                    {
                        BytesReceived = totalBytes,
                        TotalBytesToReceive = totalBytes
                    });

                    // On this path the file stays under the partial name, and that name is what
                    // gets returned as the result.
                    return UpdateResult.WithSuccess(tempPath);
                }
                catch
                {
                    _logger.LogWarning(EmbeddedStringDecoder.DecodeString("", 57472));
                    
                    if (File.Exists(tempPath))
                    {
                        File.Delete(tempPath);
                        _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58903), tempPath);
                    }
                }
            }

            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 61534), finalPath);
            // Clears any older file at the final path, because File.Move fails when the
            // destination exists.
            if(File.Exists(finalPath) && finalPath != tempPath)
            {
                File.Delete(finalPath);
                _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 57559), finalPath);
            }
            File.Move(tempPath, finalPath);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 64115), finalPath);

            // The state becomes Verified only after the file has reached its final name, so a
            // recorded Verified path points at the moved file.
            await _downloadStateManager.UpdateDownloadStateAsync(updateInfo.ProductName, currentVersion, DownloadState.Verified);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 61385), updateInfo.Version);

            progress?.Report(new Core.Models.DownloadProgress
            {
                BytesReceived = totalBytes,
                TotalBytesToReceive = totalBytes
            });

            return UpdateResult.WithSuccess(finalPath);
        }
        catch (OperationCanceledException oce) when (oce.CancellationToken.IsCancellationRequested)
        {
            _logger.LogWarning(EmbeddedStringDecoder.DecodeString("", 60328), oce.Message);

            _progressTracker.RemoveProgress(updateInfo.ProductName, currentVersion);
            await _downloadStateManager.UpdateDownloadStateAsync(updateInfo.ProductName, currentVersion, DownloadState.Pending);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58494), updateInfo.Version);

            return UpdateResult.WithPaused(EmbeddedStringDecoder.DecodeString("", 61610));
        }
        catch (OperationCanceledException ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 58908));

            _progressTracker.RemoveProgress(updateInfo.ProductName, currentVersion);
            await _downloadStateManager.UpdateDownloadStateAsync(updateInfo.ProductName, currentVersion, DownloadState.Failed, ex.Message);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 57407), ex.Message);

            return UpdateResult.WithError(string.Format(EmbeddedStringDecoder.DecodeString("", 64003), ex.Message));
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 57183));

            _progressTracker.RemoveProgress(updateInfo.ProductName, currentVersion);
            await _downloadStateManager.UpdateDownloadStateAsync(updateInfo.ProductName, currentVersion, DownloadState.Failed, ex.Message);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 63530), ex.Message);

            // Appends socket or inner-exception detail to the message returned to the caller.
            var socketDetail = GetSocketErrorDetail(ex);
            
            return UpdateResult.WithError($"{EmbeddedStringDecoder.DecodeString("", 61912)} {ex.Message}{socketDetail}");
        }
        finally
        {
            // The key-and-value overload removes the entry only if it is still this run's entry.
            // An entry that a canceller already removed, or one added later by a new run, is left
            // alone.
            _activeDownloads.TryRemove(new KeyValuePair<string, ActiveDownloadEntry>(cancellationKey, activeEntry));
            // Releases any CancelActiveDownloadAsync waiting on this run. TrySetResult does not
            // throw if the result is already set.
            completion.TrySetResult();
        }
    }

    /// <summary>
    /// Returns seconds. It allows 15 seconds per MiB, raises that to 1.5 times the time needed at
    /// the throttle limit when one is set, and never goes below 60. For example, 100 MiB gives
    /// 1500; 10 MiB at 10000 B/s gives max(150, 1049 × 1.5 = 1573) = 1573; 1 MiB gives 60. An
    /// unknown size gets 3600.
    /// </summary>
    private int CalculateDownloadTimeout(long contentLength)
    {
        if (contentLength <= 0)
            return 3600;

        var sizeBasedTimeout = (int)Math.Ceiling(contentLength / (1024.0 * 1024.0) * 15);
        
        var currentMaxSpeed = _currentMaxDownloadBytesPerSecond;
        if (currentMaxSpeed.HasValue && currentMaxSpeed.Value > 0)
        {
            var speedBasedTimeout = (int)((int)Math.Ceiling((double)contentLength / currentMaxSpeed.Value) * 1.5);
            sizeBasedTimeout = Math.Max(sizeBasedTimeout, speedBasedTimeout);
        }
        
        return Math.Max(sizeBasedTimeout, 60);
    }

    private async Task SaveContentWithResumeAsync(string url, string downloadPath, long contentLength,
        string productName, PartialVersion currentVersion, IProgress<Core.Models.DownloadProgress>? progress, FileDownloader fileDownloader,
        CancellationToken timeoutToken)
    {
        // OpenOrCreate plus the seek to the end makes new bytes append after any partial content.
        // FileShare.None keeps other handles out while the transfer runs.
        using var stream = new FileStream(downloadPath, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None, 8192, useAsync: true);
        stream.Seek(0, SeekOrigin.End);

        IProgress<(long bytesTransferred, long totalBytes, double speed)>? bytesProgress = null;
        if(progress is not null)
        {
            // Progress is reported both to the caller and to the shared tracker. This happens only
            // when the caller passed a progress sink, so without one the tracker is not updated
            // from here.
            bytesProgress = new Progress<(long bytesTransferred, long totalBytes, double speed)>(tuple =>
            {
                var progressInfo = new Core.Models.DownloadProgress
                {
                    BytesReceived = tuple.bytesTransferred,
                    TotalBytesToReceive = tuple.totalBytes,
                    DownloadSpeed = tuple.speed
                };
                
                progress.Report(progressInfo);
                _progressTracker.UpdateDetailedProgress(productName, currentVersion, progressInfo);
            });
        }

        // The limit is passed as a delegate reading the field, so a settings change made during
        // the transfer is visible to the downloader.
        await fileDownloader.DownloadWithResumeAsync(url, stream, contentLength, () => _currentMaxDownloadBytesPerSecond, _connectTimeout, bytesProgress, timeoutToken);
    }

    /// <summary>
    /// Returns true when a fresh download should start: there is no record, the recorded target
    /// differs (the old download is cleaned up first), or the lookup failed. Returns false when a
    /// record for the same target already exists.
    /// </summary>
    public async Task<bool> PrepareForDownloadAsync(string productName, PartialVersion version, FullVersion targetVersion)
    {
        try
        {
            var existingDownload = await _downloadStateManager.GetDownloadStateAsync(productName, version);
            if (existingDownload is null)
                return true;

            if (existingDownload.TargetVersion != targetVersion)
            {
                _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 62404), productName, existingDownload.TargetVersion, targetVersion);
                await CleanupDownloadsAsync(productName, version);
                return true;
            }

            return false;
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 63320), productName, version);
            return true;
        }
    }

    public async Task<string?> GetDownloadedUpdatePathAsync(string productName, PartialVersion version)
    {
        try
        {
            var download = await _downloadStateManager.GetDownloadStateAsync(productName, version);
            // Unlike the shortcut in DownloadUpdateAsync, this also requires the recorded file to
            // still exist on disk.
            if (download?.State == DownloadState.Verified && File.Exists(download.FilePath))
            {
                return download.FilePath;
            }
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 61057), productName, version);
        }

        return null;
    }

    public async Task CleanupDownloadsAsync(string productName, PartialVersion version)
    {
        // Any running download for this key is cancelled and awaited before its state and files
        // are removed.
        var cancellationKey = GetDownloadCancellationKey(productName, version);
        await CancelActiveDownloadAsync(cancellationKey);

        try
        {
            await _downloadStateManager.CleanupDownloadAsync(productName, version);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 62329), productName, version);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 62472), productName, version);
        }
    }

    /// <summary>
    /// Compares a hex SHA-256 of the whole file with the expected value, ignoring case, so an
    /// uppercase or lowercase checksum both match. Any error, such as a missing file, yields false.
    /// </summary>
    protected async Task<bool> VerifyFileIntegrityAsync(string filePath, string expectedChecksum)
    {
        try
        {
            using var sha256 = SHA256.Create();
            using var stream = File.OpenRead(filePath);
            var hash = await sha256.ComputeHashAsync(stream);
            var actualChecksum = Convert.ToHexString(hash);

            return string.Equals(actualChecksum, expectedChecksum, StringComparison.OrdinalIgnoreCase);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 57741), filePath);
            return false;
        }
    }

    public async Task<bool> VerifyDownloadIntegrityAsync(DownloadStateInfo stateInfo)
    {
        return await _downloadStateManager.VerifyDownloadIntegrityAsync(stateInfo);
    }

    /// <summary>
    /// Builds the name from product, a separator, version and the package's extension; for example,
    /// "setup.msi" keeps ".msi". A name with no extension gets a default one.
    /// </summary>
    private string GetDownloadPath(string productName, FullVersion version, string fileName)
    {
        var fileExtension = Path.GetExtension(fileName);

        if (string.IsNullOrWhiteSpace(fileExtension))
            fileExtension = EmbeddedStringDecoder.DecodeString("", 59978);

        return Path.Combine(_downloadsPath, $"{productName}{EmbeddedStringDecoder.DecodeString("", 62963)}{version}{fileExtension}");
    }

    public async Task CancelAllActiveDownloadsAsync()
    {
        // Takes a snapshot of the keys so that runs finishing and removing themselves during
        // cancellation do not affect the loop.
        var productNames = _activeDownloads.Keys.ToArray();
        if (productNames.Length == 0)
            return;

        _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 61782), productNames.Length);
        
        // All keys are cancelled concurrently, and each wait is capped at 5 seconds by
        // CancelActiveDownloadAsync.
        var tasks = productNames.Select(CancelActiveDownloadAsync);
        await Task.WhenAll(tasks);
    }

    public async Task ConvertToAvailableUpdateAsync(DownloadStateInfo state)
    {
        try
        {
            await _downloadStateManager.ConvertToAvailableUpdateAsync(state);
            _progressTracker.RemoveProgress(state.ProductName, state.CurrentVersion);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 61325), state.ProductName, state.CurrentVersion);
        }
    }

    public async Task RemoveDownloadCompletelyAsync(DownloadStateInfo state)
    {
        try
        {
            await _downloadStateManager.RemoveDownloadStateAndFileAsync(state);
            _progressTracker.RemoveProgress(state.ProductName, state.CurrentVersion);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 60964), state.ProductName, state.CurrentVersion);
        }
    }

    private async Task CancelActiveDownloadAsync(string cancellationKey)
    {
        // Removing the entry before cancelling means a second canceller for the same key finds
        // nothing and returns at once.
        if (_activeDownloads.TryRemove(cancellationKey, out var activeDownload))
        {
            try
            {
                // ObjectDisposedException is ignored, so an already disposed source does not stop
                // the wait below.
                await activeDownload.Cts.CancelAsync();
            }
            catch (ObjectDisposedException)
            {
            }

            try
            {
                // Waits for the run's finally block to signal completion, logging a warning after
                // 5 seconds instead of waiting longer.
                await activeDownload.Completion.Task.WaitAsync(TimeSpan.FromSeconds(5));
            }
            catch (TimeoutException)
            {
                _logger.LogWarning(EmbeddedStringDecoder.DecodeString("", 59430), cancellationKey);
            }
        }
    }

    private static string GetDownloadCancellationKey(string productName, PartialVersion version)
    {
        return $"{productName}{EmbeddedStringDecoder.DecodeString("", 61676)}{version}";
    }

    /// <summary>
    /// Extracts socket-level error detail (SocketError enum + Win32 error code)
    /// from a SocketException in the exception chain.
    /// </summary>
    private static string GetSocketErrorDetail(Exception ex)
    {
        // Only the exception itself and its direct inner exception are checked; deeper nesting is
        // not searched.
        SocketException? socketEx = ex as SocketException
                                    ?? ex.InnerException as SocketException;

        if (socketEx is not null)
        {
            return $"{EmbeddedStringDecoder.DecodeString("", 57765)}{socketEx.SocketErrorCode}{EmbeddedStringDecoder.DecodeString("", 57483)}{socketEx.ErrorCode}{EmbeddedStringDecoder.DecodeString("", 61822)}";
        }

        // Without a socket exception, the inner exception's type name and message are reported
        // instead; with no inner exception, nothing is appended.
        if (ex.InnerException is not null)
        {
            return $"{EmbeddedStringDecoder.DecodeString("", 63359)}{ex.InnerException.GetType().Name}{EmbeddedStringDecoder.DecodeString("", 59394)}{ex.InnerException.Message}{EmbeddedStringDecoder.DecodeString("", 61822)}";
        }

        return string.Empty;
    }

    /// <summary>
    /// Cts lets cancellers stop the run, and Completion is set in the run's finally block so
    /// cancellers can wait for it to end.
    /// </summary>
    private sealed record ActiveDownloadEntry(CancellationTokenSource Cts, TaskCompletionSource Completion);
}
