using System.Buffers.Binary;
using System.IO.Pipes;
using System.Text;
using Welvidex.Updater.ClientApi.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Utilities;

namespace Welvidex.Tests.Updater;

/// <summary>Records the requests the client API hands to its transport and answers with a fixed outcome.</summary>
internal sealed class RecordingServiceCommunication : IServiceCommunication
{
    public bool Answer { get; set; } = true;
    public List<object> Requests { get; } = new();

    public Task<T> SendRequestAsync<T>(object request) where T : class
    {
        Requests.Add(request);
        return Task.FromResult((T)(object)new ServiceResponse { Success = Answer });
    }
}

/// <summary>
/// A pipe server in the test speaking the updater service's framing (4-byte little-endian length, then UTF-8 JSON,
/// one request per connection), on a pipe of its own; the client side is Core's NamedPipeClient.
/// </summary>
internal sealed class FramedPipeServer : IServiceCommunication
{
    private readonly string _pipeName = "WelvidexTests_" + Guid.NewGuid().ToString("N");

    public Task<T> SendRequestAsync<T>(object request) where T : class =>
        NamedPipeClient.SendRequestAsync<T>(_pipeName, request, 5000);

    /// <summary>Answers one request with <paramref name="responseJson"/> and returns the request's JSON.</summary>
    public async Task<string> ServeOnceAsync(string responseJson)
    {
        using var pipe = new NamedPipeServerStream(_pipeName, PipeDirection.InOut, 1, PipeTransmissionMode.Byte, PipeOptions.Asynchronous);
        await pipe.WaitForConnectionAsync();
        var length = new byte[4];
        await pipe.ReadExactlyAsync(length);
        var body = new byte[BinaryPrimitives.ReadInt32LittleEndian(length)];
        await pipe.ReadExactlyAsync(body);

        var response = Encoding.UTF8.GetBytes(responseJson);
        BinaryPrimitives.WriteInt32LittleEndian(length, response.Length);
        await pipe.WriteAsync(length);
        await pipe.WriteAsync(response);
        await pipe.FlushAsync();
        return Encoding.UTF8.GetString(body);
    }
}
