/*
 * Declares two download operations: one returns the HTTP response for a URL, and the other writes
 * a resumable download into a caller-supplied stream.
 */
namespace Welvidex.Updater.Service.Services.Downloads;

using System.Diagnostics.CodeAnalysis;
using System.Net.Http.Headers;
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Options;

interface IFileDownloader
{
    /// <summary>
    /// Downloads file from specified URL
    /// </summary>
    /// <param name="url"></param>
    /// <param name="cancellationToken"></param>
    /// <exception cref="InvalidPathException"></exception>
    /// <exception cref="InsufficientDiskSpaceException"></exception>
    /// <returns></returns>
    Task<HttpResponseMessage> DownloadAsync(string url, CancellationToken cancellationToken = default);

    /// <summary>
    /// The throttle is read through a delegate returning a nullable long, and progress reports a
    /// tuple of bytes, total bytes and speed.
    /// </summary>
    Task DownloadWithResumeAsync(
        string url,
        Stream destinationStream,
        long totalBytes,
        Func<long?> getThrottle,
        TimeSpan connectTimeout,
        IProgress<(long bytes, long totalBytes, double speed)>? progress = null,
        CancellationToken cancellationToken = default);
}
