using System.Net.Http.Headers;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services.Downloads;

internal class FileDownloader : IFileDownloader
{
    private readonly HttpClient _httpClient;
    private readonly ILogger<FileDownloader>? _logger;
    private readonly TimeSpan _readTimeout;
    private readonly int _maxRetries;
    private readonly TimeSpan _retryBaseDelay;
    /// <summary>
    /// Bytes of progress between reconnects needed to clear the failure count; see the check in
    /// DownloadWithResumeAsync.
    /// </summary>
    private static readonly long RetryResetThreshold = 1_048_576; // 1 MB

    public FileDownloader(
        HttpClient httpClient,
        TimeSpan? readTimeout = null,
        int? maxRetries = null,
        TimeSpan? retryBaseDelay = null,
        ILogger<FileDownloader>? logger = null)
    {
        _httpClient = httpClient;
        _readTimeout = readTimeout ?? TimeSpan.FromSeconds(60);
        _maxRetries = maxRetries ?? 5;
        _retryBaseDelay = retryBaseDelay ?? TimeSpan.FromSeconds(5);
        _logger = logger;
    }

    public async Task<HttpResponseMessage> DownloadAsync(string url, CancellationToken cancellationToken = default)
    {
        return await _httpClient.GetAsync(url, HttpCompletionOption.ResponseHeadersRead, cancellationToken);
    }

    /// <summary>
    /// Size of the file at <paramref name="url"/> from the Content-Length of a HEAD request; 0 when the server does not
    /// tell it.
    /// </summary>
    public async Task<long> GetDownloadedFileSizeAsync(string url, CancellationToken cancellationToken = default)
    {
        using var response = await _httpClient.SendAsync(new HttpRequestMessage(HttpMethod.Head, url), cancellationToken);
        response.EnsureSuccessStatusCode();
        return response.Content.Headers.ContentLength ?? 0;
    }

    public async Task DownloadWithResumeAsync(
        string url,
        Stream destinationStream,
        long totalBytes,
        Func<long?> getThrottle,
        TimeSpan connectTimeout,
        IProgress<(long bytes, long totalBytes, double speed)>? progress = null,
        CancellationToken cancellationToken = default)
    {
        var consecutiveFailures = 0;
        // Starts at whatever the stream already holds, so a partly filled stream is resumed from
        // its current length.
        long bytesAtLastSuccessfulConnection = destinationStream.Length;

        while (true)
        {
            cancellationToken.ThrowIfCancellationRequested();

            HttpResponseMessage response;
            try
            {
                using var connectCts = new CancellationTokenSource();
                // Limits connecting and receiving headers only; the body is read under the
                // per-read timeout in StreamContentAsync.
                connectCts.CancelAfter(connectTimeout);
                using var linkedCts = CancellationTokenSource.CreateLinkedTokenSource(
                    cancellationToken, connectCts.Token);

                response = await _httpClient.GetAsync(
                    url, HttpCompletionOption.ResponseHeadersRead, linkedCts.Token);
            }
            catch (Exception ex) when (IsTransientError(ex, cancellationToken) && consecutiveFailures < _maxRetries)
            {
                consecutiveFailures++;
                // Doubling per failure; with the 5 s base and 5 retries the waits are 5, 10, 20,
                // 40 and 80 s. The shift and multiply are unchecked, so a very large base or retry
                // count wraps the tick value.
                var delay = TimeSpan.FromTicks(_retryBaseDelay.Ticks * (1L << (consecutiveFailures - 1))); // exponential: base * 2^(n-1)
                _logger?.LogWarning(
                    "Download connection failed (attempt {A}/{Max}, retry in {Delay}): {Error}",
                    consecutiveFailures, _maxRetries, delay, ex.Message);
                await Task.Delay(delay, cancellationToken);
                continue;
            }

            using (response)
            {
                // Check Accept-Ranges header — does the server support resume?
                var supportsResume = response.Headers.AcceptRanges.Contains("bytes", StringComparer.OrdinalIgnoreCase);
                // Resume is still attempted; the status and range checks below decide whether the
                // data is kept.
                if (!supportsResume)
                {
                    _logger?.LogWarning("Server does not advertise Accept-Ranges: bytes — downloads cannot resume. " +
                        "If interrupted, download will restart from the beginning.");
                }

                try
                {
                    response.EnsureSuccessStatusCode();

                    // Reset consecutive failures when we made significant progress
                    if (destinationStream.Length - bytesAtLastSuccessfulConnection >= RetryResetThreshold)
                    {
                        consecutiveFailures = 0;
                    }

                    bytesAtLastSuccessfulConnection = destinationStream.Length;

                    // A zero-length file still sends "bytes=0-"; the header is only attached to
                    // the second request below, which is sent only when something is already on
                    // disk.
                    var rangeRequest = new RangeHeaderValue(destinationStream.Length, null);

                    if (destinationStream.Length > 0)
                    {
                        // The first response was probed without a Range header, so when data is
                        // already on disk it is dropped and the request is re-sent with the
                        // offset. Its status was already checked, so a failing ranged reply is
                        // judged only by the checks that follow.
                        response.Dispose();

                        using var resumeConnectCts = new CancellationTokenSource();
                        resumeConnectCts.CancelAfter(connectTimeout);
                        using var resumeLinkedCts = CancellationTokenSource.CreateLinkedTokenSource(
                            cancellationToken, resumeConnectCts.Token);

                        response = await _httpClient.SendAsync(new HttpRequestMessage(HttpMethod.Get, url)
                        {
                            Headers = { Range = rangeRequest }
                        }, HttpCompletionOption.ResponseHeadersRead, resumeLinkedCts.Token);
                    }

                    // Check HTTP 416 Range Not Satisfiable — data is corrupted or already complete
                    if (response.StatusCode == System.Net.HttpStatusCode.RequestedRangeNotSatisfiable)
                    {
                        _logger?.LogWarning("HTTP 416! : File is already complete or data is corrupted. Discarding and restarting.");
                        // Not transient, so this leaves the method with the partial data still in
                        // the stream.
                        throw new InvalidOperationException(
                            $"HTTP 416 Range Not Satisfiable — max length {totalBytes}");
                    }

                    // Reset + Restart on unexpected status
                    if (response.StatusCode == System.Net.HttpStatusCode.OK)
                    {
                        if (destinationStream.Length > 0)
                        {
                            _logger?.LogWarning("Server ignored Range header and returned full file. Resetting and restarting from 0.");
                            destinationStream.SetLength(0);
                            // Good practice: rebind progress to zero for display.
                            // We don't know the "new" totalBytes until we read Content-Length.
                            var fullFileSize = response.Content.Headers.ContentLength ?? totalBytes;
                            progress?.Report((0L, fullFileSize, 0));
                            // The using block disposes this response before the next pass, so the
                            // full body it offered is never read; the next request starts from an
                            // empty file.
                            continue; // Restart loop, entirely resetting download.
                        }
                        else
                        {
                            // Normal fresh 200 OK fetch
                            var fullLength = response.Content.Headers.ContentLength ?? totalBytes;
                            // Starts counting at 0 since the file is empty here. Unlike the resume
                            // path, no flush follows.
                            var bytesRead = await StreamContentAsync(
                                response.Content, destinationStream, fullLength, 0,
                                getThrottle, progress, cancellationToken);
                            return;
                        }
                    }

                    // Reset if we sent a non-zero offset, and server responded 206 Partial Content but went back to its own zero-based byte count.
                    // E.g. Server ignores Range headers wildly and returns 206 Partial Content but with `bytes 0-...` 
                    if (response.StatusCode == System.Net.HttpStatusCode.PartialContent
                        && destinationStream.Length > 0
                        && response.Content.Headers.ContentRange != null
                        && (response.Content.Headers.ContentRange.From == null || response.Content.Headers.ContentRange.From.Value == 0))
                    {
                        _logger?.LogWarning("Server ignored Range offset and returned 206 starting from 0. Resetting and restarting.");
                        destinationStream.SetLength(0);
                        progress?.Report((0L, totalBytes, 0));
                        continue; // Restart loop, totally fresh.
                    }

                    // Format mismatch on resume: we asked for a specific byte offset, but the server 
                    // responded with something else entirely (e.g. 200 OK, 206 without Content-Range, etc)
                    if (destinationStream.Length > 0
                        && response.StatusCode != System.Net.HttpStatusCode.PartialContent
                        && response.StatusCode != System.Net.HttpStatusCode.OK)
                    {
                        var statusError = new HttpRequestException(response.ReasonPhrase, null, response.StatusCode);
                        if (IsTransientError(statusError, cancellationToken)) throw statusError;
                        _logger?.LogWarning("Server did not return an expected status code (got {Status}). Discarding local file and restarting.", response.StatusCode);
                        destinationStream.SetLength(0);
                        progress?.Report((0L, totalBytes, 0));
                        continue; // Restart loop, totally fresh.
                    }

                    // PartialContent — resume from our existing file
                    // Check Content-Range when available (non-zero resume offset).

                    // First-chunk case check (destinationStream.Length == 0) is excluded because 
                    // some clients/servers omit or use odd formats for Content-Range on the first range response.
                    if (destinationStream.Length > 0 && response.Content.Headers.ContentRange != null)
                    {
                        var contentRange = response.Content.Headers.ContentRange;
                        if (contentRange.From is null || contentRange.From.Value != destinationStream.Length)
                        {
                            // Bad range — server returned content for a different offset than we asked
                            _logger?.LogWarning(
                                "Content-Range mismatch: wanted from {Expected}, got {ActualFrom}. Discarding and restarting.",
                                destinationStream.Length, contentRange.From);
                            destinationStream.SetLength(0);
                            progress?.Report((0L, totalBytes, 0));
                            continue; // Restart loop, totally fresh.
                        }
                    }

                    var contentLength = response.Content.Headers.ContentLength ?? -1;

                    // Remaining bytes must equal totalBytes minus what is on disk, e.g. total
                    // 10,000 with 4,000 held expects 6,000. A missing Content-Length (-1) skips
                    // this check.
                    if (contentLength != -1 && destinationStream.Length > 0
                        && contentLength != (totalBytes - destinationStream.Length))
                    {
                        _logger?.LogWarning(
                            "Content-Length ({CL}) doesn't match expected remaining bytes ({Expected}). " +
                            "Remote file may have changed or mock server returned different data — discarding and restarting from 0.",
                            contentLength, totalBytes - destinationStream.Length);
                        destinationStream.SetLength(0);
                        progress?.Report((0L, totalBytes, 0));
                        continue;
                    }

                    // Run the streaming download
                    var received = await StreamContentAsync(
                        response.Content, destinationStream, totalBytes, destinationStream.Length,
                        getThrottle, progress, cancellationToken);

                    // Flush to disk
                    await destinationStream.FlushAsync(cancellationToken);
                    return;
                }
                catch (Exception ex) when (IsTransientError(ex, cancellationToken) && consecutiveFailures < _maxRetries)
                {
                    consecutiveFailures++;
                    var delay = TimeSpan.FromTicks(_retryBaseDelay.Ticks * (1L << (consecutiveFailures - 1)));
                    _logger?.LogWarning(
                        "Transient error during streaming (attempt {A}/{Max}, retry in {Delay} at byte {Pos}): {Error}",
                        consecutiveFailures, _maxRetries, delay, destinationStream.Length, ex.Message);
                    await Task.Delay(delay, cancellationToken);
                    continue;
                }
            } // using response
        } // while (true)
    }

    /// <summary>Bytes per second received since <paramref name="since"/>.</summary>
    private static double Speed(long bytes, DateTimeOffset since) =>
        bytes / Math.Max(0.001, (DateTimeOffset.UtcNow - since).TotalSeconds);

    /// <summary>
    /// Reads from the HTTP response stream, applying bandwidth throttle, updating the
    /// files stream, and publishing progress.
    /// Returns the total bytes received (including previously already received ones).
    /// </summary>
    private async Task<long> StreamContentAsync(
        HttpContent content,
        Stream destinationStream,
        long totalBytes,
        long alreadyReceived,
        Func<long?> getThrottle,
        IProgress<(long bytes, long totalBytes, double speed)>? progress,
        CancellationToken cancellationToken)
    {
        var received = alreadyReceived;
        await using var stream = await content.ReadAsStreamAsync(cancellationToken);
        var buffer = new byte[81920];

        var startTime = DateTimeOffset.UtcNow;
        long periodBytes = 0;
        // The throttle is read in bytes per second; null or 0 means unlimited. It is re-read at
        // each window reset so rate changes apply while a download runs.
        long? periodLimit = getThrottle();
        var periodStartTime = DateTimeOffset.UtcNow;
        // Throttle window length. Each window is one 375 ms slice of the per-second rate.
        var periodDuration = TimeSpan.FromMilliseconds(375);

        while (true)
        {
            cancellationToken.ThrowIfCancellationRequested();

            // A fresh timeout per read, so the limit applies to a single stalled read, not to the
            // whole transfer.
            using var readCts = new CancellationTokenSource();
            readCts.CancelAfter(_readTimeout);
            using var linkedCts = CancellationTokenSource.CreateLinkedTokenSource(
                cancellationToken, readCts.Token);

            int read;
            try
            {
                // Under a throttle a read takes at most an eighth of a window's allowance, so chunks fit the
                // allowance that shrinks as the window runs down.
                var readSize = periodLimit is > 0 ? (int)Math.Clamp(periodLimit.Value * periodDuration.TotalSeconds / 8, 1, buffer.Length) : buffer.Length;
                read = await stream.ReadAsync(buffer, 0, readSize, linkedCts.Token);
            }
            catch (OperationCanceledException) when (!cancellationToken.IsCancellationRequested)
            {
                throw new TimeoutException(
                    $"Read timed out after {_readTimeout.TotalSeconds}s — connection likely stalled.");
            }

            if (read == 0)
            {
                break; // EOF — server closed connection
            }

            // Snapshot length before write; a destination stream that is
            // already disposed ends the read loop.
            long streamLengthBefore;
            try
            {
                // Value is unused; the read only probes whether the stream is still open.
                streamLengthBefore = destinationStream.Length;
            }
            catch (ObjectDisposedException)
            {
                break; // Stream was already closed/disposed — exit cleanly
            }

            while (true)
            {
                // Unlimited bandwidth
                if (periodLimit is null or 0)
                {
                    await destinationStream.WriteAsync(buffer, 0, read, cancellationToken);
                    received += read;

                    if (totalBytes > 0 && progress is not null)
                    {
                        progress.Report((received, totalBytes, Speed(received - alreadyReceived, startTime)));
                    }

                    periodStartTime = DateTimeOffset.UtcNow;
                    periodBytes = 0;
                    periodLimit = getThrottle();

                    break;
                }

                var now = DateTimeOffset.UtcNow;
                var periodElapsed = now - periodStartTime;

                if (periodElapsed >= periodDuration)
                {
                    // Window elapsed — reset it
                    periodStartTime = now;
                    periodBytes = 0;
                    periodLimit = getThrottle();
                }
                else
                {
                    // Allowance shrinks as the window runs down: at 1,000,000 B/s with 100 ms
                    // elapsed it is 1,000,000 × 0.275 = 275,000 bytes. Reads are capped below a fresh
                    // window's allowance, so a chunk that does not fit waits for the next window.
                    var periodAllowance = (long)(periodLimit.Value * (periodDuration.TotalSeconds - periodElapsed.TotalSeconds));
                    if (periodBytes + read <= periodAllowance)
                    {
                        // Under this window's limit — write without sleeping
                        await destinationStream.WriteAsync(buffer, 0, read, cancellationToken);
                        received += read;
                        periodBytes += read;

                        if (totalBytes > 0 && progress is not null)
                        {
                            progress.Report((received, totalBytes, Speed(received - alreadyReceived, startTime)));
                        }

                        break;
                    }
                    else
                    {
                        // Period already exceeded (e.g -bandwidth reduced) —
                        // sleep till next window to enforce throttle
                        var windowExpiresAt = periodStartTime + periodDuration;
                        var sleepMs = (windowExpiresAt - now).TotalMilliseconds;
                        // At least 1 ms so a rounding-to-zero wait still yields before
                        // re-checking.
                        await Task.Delay((int)Math.Max(1, sleepMs), cancellationToken);
                    }
                }

                // Reached after either a window reset or a sleep; the next pass of the inner loop
                // re-evaluates the fresh window against the same buffer.
                periodBytes = 0;
                periodLimit = getThrottle();
            }
        }

        return received;
    }

    /// <summary>
    /// Determines whether an exception is transient and worth retrying.
    /// </summary>
    internal static bool IsTransientError(Exception ex, CancellationToken? cancellationToken = default)
    {
        // Network-level transient errors
        if (ex is TimeoutException or IOException
            || (ex is HttpRequestException hre2
                && hre2.StatusCode is System.Net.HttpStatusCode.RequestTimeout
                    or System.Net.HttpStatusCode.BadGateway
                    or System.Net.HttpStatusCode.ServiceUnavailable
                    or System.Net.HttpStatusCode.GatewayTimeout))
        {
            return true;
        }

        // HTTP failures without a status code, unless DNS resolution failed for good
        if (ex is HttpRequestException hre
            && hre.StatusCode is null
            && !IsPermanentDnsError(hre))
        {
            return true;
        }

        // Socket-level failures other than DNS resolution (raw, not wrapped in HttpRequestException)
        if (ex is System.Net.Sockets.SocketException se
            && se.SocketErrorCode is not (System.Net.Sockets.SocketError.HostNotFound
                or System.Net.Sockets.SocketError.NoData))
        {
            return true;
        }

        // Operation cancelled due to network problems wrapping an IOException
        if (ex is OperationCanceledException { InnerException: IOException })
        {
            return true;
        }

        // TaskCanceledException — could be HTTP timeout (transient) or user cancel (not)
        if (ex is TaskCanceledException)
        {
            // Caller cancellation is excluded; any other TaskCanceledException, such as the
            // connect timeout firing or HttpClient.Timeout, is treated as retryable.
            return cancellationToken?.IsCancellationRequested != true; // not user cancel → probably HTTP timeout → retry
        }

        return false;
    }

    /// <summary>
    /// Detects DNS resolution failures that won't recover via retry.
    /// Checks the inner exception of the HttpRequestException.
    /// </summary>
    private static bool IsPermanentDnsError(HttpRequestException ex)
    {
        var inner = ex.InnerException;

        if (inner is System.Net.Sockets.SocketException se
            && se.SocketErrorCode is System.Net.Sockets.SocketError.HostNotFound
                or System.Net.Sockets.SocketError.NoData)
        {
            return true;
        }

        // DNS resolution wraps as AggregateException in some .NET versions
        if (inner is AggregateException agg)
        {
            // Permanent only if every inner exception is a DNS failure; any other failure among
            // them keeps the error retryable. An empty list also counts as permanent.
            return agg.InnerExceptions.All(e => e is System.Net.Sockets.SocketException aggEx2
                && aggEx2.SocketErrorCode is System.Net.Sockets.SocketError.HostNotFound
                    or System.Net.Sockets.SocketError.NoData);
        }

        return false;
    }
}
