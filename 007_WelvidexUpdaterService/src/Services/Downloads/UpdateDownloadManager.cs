using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Utilities;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Net.Sockets;
using System.Security.Cryptography;
using Microsoft.Extensions.Http;

namespace Welvidex.Updater.Service.Services.Downloads;

internal class UpdateDownloadManager : IUpdateDownloadManager
{
    private readonly ILogger<UpdateDownloadManager> _logger;
    private readonly ILogger<FileDownloader> _fileDownloaderLogger;
    private readonly string _downloadsPath;
    private readonly DownloadStateManager _downloadStateManager;
    private readonly IHttpClientFactory _httpClientFactory;
    private readonly DownloadProgressTracker _progressTracker;
    private readonly Func<Task<UserSettings>> _getSettingsAsync;
    private readonly IInstallerSignatureVerifier _signatureVerifier;
    private readonly TimeSpan _connectTimeout;
    private readonly TimeSpan? _readTimeout;
    private readonly TimeSpan? _totalTimeoutOverride;
    private readonly int _maxRetries;
    private readonly TimeSpan _retryBaseDelay;
    
    private long? _currentMaxDownloadBytesPerSecond;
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
        _downloadsPath = downloadsPath ?? Path.Combine(PathHelper.ServicePath, "Downloads");
        this.StringTranslatorCs = translator;
        _signatureVerifier = signatureVerifier;
        _connectTimeout = connectTimeout ?? TimeSpan.FromSeconds(30);
        _readTimeout = readTimeout;
        _totalTimeoutOverride = totalTimeoutOverride;
        _maxRetries = maxRetries ?? 5;
        _retryBaseDelay = retryBaseDelay ?? TimeSpan.FromSeconds(5);

        settingsProvider.SettingsChanged += OnSettingsChanged;
        _ = InitializeThrottleSettingAsync();
        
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
        var cancellationKey = GetDownloadCancellationKey(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest);

        var cts = new CancellationTokenSource();
        var completion = new TaskCompletionSource();
        var activeEntry = new ActiveDownloadEntry(cts, completion);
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
            var currentDownload = await _downloadStateManager.GetDownloadStateAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest);
            if (currentDownload?.State == DownloadState.Completed && currentDownload.FilePath is not null)
            {
                return UpdateResult.WithSuccess(currentDownload.FilePath);
            }
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58852));

            var fileName = updateInfo.PackageName ?? EmbeddedStringDecoder.DecodeString("", 59978);
            downloadPath = GetDownloadPath(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, fileName);
            tempPath = downloadPath + EmbeddedStringDecoder.DecodeString("", 60460);
            finalPath = downloadPath;
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 57169), downloadPath);

            if (currentDownload is null)
            {
                await _downloadStateManager.StartDownloadAsync(
                    updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, DownloadState.Downloading,
                    currentVersion, downloadPath);
                _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58100));
            }

            long totalBytes = 0;
            var progressInfo = new Core.Models.DownloadProgress
            {
                MaxDownloadBytesPerSecond = _currentMaxDownloadBytesPerSecond
            };

            var currentState = await _downloadStateManager.GetDownloadStateAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest);
            long existingLength = 0;
            if (currentState != null && !string.IsNullOrEmpty(currentState.TempFilePath) && File.Exists(currentState.TempFilePath))
            {
                var fileInfo = new FileInfo(currentState.TempFilePath);
                existingLength = fileInfo.Length;
                _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 60371), existingLength, currentState.TempFilePath);
            }
            progressInfo.DownloadedBytes = existingLength;

            using var linkedCts = CancellationTokenSource.CreateLinkedTokenSource(cts.Token);
            using var timeoutCts = new CancellationTokenSource(TimeSpan.FromMinutes(10));
            var combinedToken = CancellationTokenSource.CreateLinkedTokenSource(timeoutCts.Token, linkedCts.Token);
            lastSpeedCheckBytes = existingLength;

            downloader = new FileDownloader(_httpClientFactory, _progressTracker, _signatureVerifier, _fileDownloaderLogger,
            maxConnectTimeout: _connectTimeout,
            explicitReadTimeout: _readTimeout,
            totalTimeoutOverride: _totalTimeoutOverride,
            maxRetries: _maxRetries,
            retryBaseDelay: _retryBaseDelay);

            speedStopwatch = Stopwatch.StartNew();
            totalBytes = await downloader.GetDownloadedFileSizeAsync(updateInfo.DownloadUrl!, combinedToken.Token);

            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 59214), updateInfo.DownloadUrl, totalBytes);

            var downloadTimeout = CalculateDownloadTimeout(totalBytes);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 62855), downloadTimeout);
            using var downloadTimeoutCts = new CancellationTokenSource(TimeSpan.FromSeconds(downloadTimeout));
            using var downloadCombinedToken = CancellationTokenSource.CreateLinkedTokenSource(combinedToken.Token, downloadTimeoutCts.Token);

            await SaveContentWithResumeAsync(updateInfo.DownloadUrl!, tempPath, totalBytes,
                updateInfo.ProductName, currentVersion, progress, downloader, downloadCombinedToken.Token);

            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58933), tempPath);

            if (!await VerifyFileIntegrityAsync(tempPath, updateInfo.Checksum!))
            {
                _logger.LogError(EmbeddedStringDecoder.DecodeString("", 58163), tempPath);
                
                if (File.Exists(tempPath))
                {
                    File.Delete(tempPath);
                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 62814), tempPath);
                }

                if (File.Exists(downloadPath))
                {
                    File.Move(downloadPath, tempPath);
                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 60756), downloadPath, tempPath);
                }

                try
                {
                    await downloader.VerifyEmbeddedSignatureAsync(tempPath, combinedToken.Token);

                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 60511));
                    await _downloadStateManager.CompleteDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, true, tempPath: tempPath);
                    _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 59322), tempPath);

                    progress?.Report(new Core.Models.DownloadProgress
                    {
                        Percentage = 100,
                        DownloadedBytes = totalBytes,
                        TotalBytes = totalBytes
                    });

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
            if(File.Exists(finalPath))
            {
                File.Delete(finalPath);
                _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 57559), finalPath);
            }
            File.Move(tempPath, finalPath);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 64115), finalPath);

            await _downloadStateManager.CompleteDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, true, tempPath: finalPath);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 61385), updateInfo.NextVersion);

            progress?.Report(new Core.Models.DownloadProgress
            {
                Percentage = 100,
                DownloadedBytes = totalBytes,
                TotalBytes = totalBytes
            });

            return UpdateResult.WithSuccess(finalPath);
        }
        catch (OperationCanceledException oce) when (oce.CancellationToken.IsCancellationRequested)
        {
            _logger.LogWarning(EmbeddedStringDecoder.DecodeString("", 60328), oce.Message);

            await _progressTracker.PauseDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest);
            await _downloadStateManager.PauseDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 58494), updateInfo.NextVersion);

            return UpdateResult.WithPaused(EmbeddedStringDecoder.DecodeString("", 61610));
        }
        catch (OperationCanceledException ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 58908));

            await _progressTracker.FailDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, ex.Message);
            await _downloadStateManager.FailDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, ex.Message);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 57407), ex.Message);

            return UpdateResult.WithError(string.Format(EmbeddedStringDecoder.DecodeString("", 64003), ex.Message));
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 57183));

            await _progressTracker.FailDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, ex.Message);
            await _downloadStateManager.FailDownloadAsync(updateInfo.ProductName, updateInfo.NextVersion.ThisOrHighest, ex.Message);
            _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 63530), ex.Message);

            var socketDetail = GetSocketErrorDetail(ex);
            
            return UpdateResult.WithError($"{EmbeddedStringDecoder.DecodeString("", 61912)} {ex.Message}{socketDetail}");
        }
        finally
        {
            _activeDownloads.TryRemove(new KeyValuePair<string, ActiveDownloadEntry>(cancellationKey, activeEntry));
            completion.TrySetResult();
        }
    }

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
        using var stream = new FileStream(downloadPath, FileMode.Create, FileAccess.ReadWrite, FileShare.None, 8192, useAsync: true);

        IProgress<(long bytesTransferred, long totalBytes, double speed)>? bytesProgress = null;
        if(progress is not null)
        {
            bytesProgress = new Progress<(long bytesTransferred, long totalBytes, double speed)>(tuple =>
            {
                var progressInfo = new Core.Models.DownloadProgress
                {
                    DownloadedBytes = tuple.bytesTransferred,
                    TotalBytes = tuple.totalBytes,
                    SpeedBytesPerSecond = tuple.speed
                };
                
                progress.Report(progressInfo);
                _progressTracker.UpdateDownloadProgress(productName, currentVersion, progressInfo);
            });
        }

        await fileDownloader.DownloadFileAsync(url, stream, contentLength, () => _currentMaxDownloadBytesPerSecond, _connectTimeout, bytesProgress, timeoutToken);
    }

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
            if (download?.State == DownloadState.Completed && File.Exists(download.FilePath))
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

    private string GetDownloadPath(string productName, FullVersion version, string fileName)
    {
        var fileExtension = Path.GetExtension(fileName);

        if (string.IsNullOrWhiteSpace(fileExtension))
            fileExtension = EmbeddedStringDecoder.DecodeString("", 59978);

        return Path.Combine(_downloadsPath, $"{productName}{EmbeddedStringDecoder.DecodeString("", 62963)}{version}{fileExtension}");
    }

    public async Task CancelAllActiveDownloadsAsync()
    {
        var productNames = _activeDownloads.Keys.ToArray();
        if (productNames.Length == 0)
            return;

        _logger.LogInformation(EmbeddedStringDecoder.DecodeString("", 61782), productNames.Length);
        
        var tasks = productNames.Select(CancelActiveDownloadAsync);
        await Task.WhenAll(tasks);
    }

    public async Task ConvertToAvailableUpdateAsync(DownloadStateInfo state)
    {
        try
        {
            await _downloadStateManager.ConvertToAvailableUpdateAsync(state);
            _progressTracker.RemoveDownloadProgress(state.ProductName, state.Version);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 61325), state.ProductName, state.Version);
        }
    }

    public async Task RemoveDownloadCompletelyAsync(DownloadStateInfo state)
    {
        try
        {
            await _downloadStateManager.RemoveDownloadAsync(state);
            _progressTracker.RemoveDownloadProgress(state.ProductName, state.Version);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, EmbeddedStringDecoder.DecodeString("", 60964), state.ProductName, state.Version);
        }
    }

    private async Task CancelActiveDownloadAsync(string cancellationKey)
    {
        if (_activeDownloads.TryRemove(cancellationKey, out var activeDownload))
        {
            try
            {
                await activeDownload.Cts.CancelAsync();
            }
            catch (ObjectDisposedException)
            {
            }

            try
            {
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
        SocketException? socketEx = ex as SocketException
                                    ?? ex.InnerException as SocketException;

        if (socketEx is not null)
        {
            return $"{EmbeddedStringDecoder.DecodeString("", 57765)}{socketEx.SocketErrorCode}{EmbeddedStringDecoder.DecodeString("", 57483)}{socketEx.ErrorCode}{EmbeddedStringDecoder.DecodeString("", 61822)}";
        }

        if (ex.InnerException is not null)
        {
            return $"{EmbeddedStringDecoder.DecodeString("", 63359)}{ex.InnerException.GetType().Name}{EmbeddedStringDecoder.DecodeString("", 59394)}{ex.InnerException.Message}{EmbeddedStringDecoder.DecodeString("", 61822)}";
        }

        return string.Empty;
    }

    private sealed record ActiveDownloadEntry(CancellationTokenSource Cts, TaskCompletionSource Completion);
}
