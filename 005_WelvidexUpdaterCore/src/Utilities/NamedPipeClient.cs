using System;
using System.IO;
using System.IO.Pipes;
using System.Text.Json;
using System.Threading;
using System.Threading.Tasks;

namespace Welvidex.Updater.Core.Utilities;

/// <summary>
/// Sends one request to the updater service over its named pipe and reads the answer.
/// Framing, both ways: a 4-byte little-endian length, then that many bytes of UTF-8 JSON (camelCase).
/// </summary>
internal static class NamedPipeClient
{
    private static readonly JsonSerializerOptions JsonOptions = new()
    {
        PropertyNameCaseInsensitive = true,
        PropertyNamingPolicy = JsonNamingPolicy.CamelCase,
    };

    /// <exception cref="TimeoutException">No server answered on the pipe within <paramref name="timeoutMs"/>.</exception>
    public static async Task<T> SendRequestAsync<T>(string pipeName, object request, int timeoutMs) where T : class
    {
        using var pipe = new NamedPipeClientStream(".", pipeName, PipeDirection.InOut, PipeOptions.Asynchronous);
        await pipe.ConnectAsync(timeoutMs).ConfigureAwait(false);

        using var cancellation = new CancellationTokenSource(timeoutMs);
        var payload = JsonSerializer.SerializeToUtf8Bytes(request, request.GetType(), JsonOptions);
        await pipe.WriteAsync(BitConverter.GetBytes(payload.Length), cancellation.Token).ConfigureAwait(false);
        await pipe.WriteAsync(payload, cancellation.Token).ConfigureAwait(false);
        await pipe.FlushAsync(cancellation.Token).ConfigureAwait(false);

        var lengthBuffer = new byte[4];
        await pipe.ReadExactlyAsync(lengthBuffer, cancellation.Token).ConfigureAwait(false);
        var body = new byte[BitConverter.ToInt32(lengthBuffer, 0)];
        await pipe.ReadExactlyAsync(body, cancellation.Token).ConfigureAwait(false);

        return JsonSerializer.Deserialize<T>(body, JsonOptions)
               ?? throw new InvalidDataException("The service sent an empty response");
    }
}
