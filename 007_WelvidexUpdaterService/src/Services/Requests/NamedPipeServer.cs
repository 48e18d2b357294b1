/*
 * Runs a named-pipe request server that accepts clients in a loop and answers each client on its
 * own background task. StartAsync creates a fresh server stream on each pass, waits for a
 * connection, then hands the connected stream to a task that owns and disposes it, so the loop can
 * listen again at once. Requests and replies share one framing: a 4-byte length followed by that
 * many bytes of UTF-8 JSON. A request passes the length, brace and control-character checks before
 * RequestDispatcher handles it. Stop cancels the token source that StartAsync creates, so it only
 * has an effect once StartAsync has begun.
 */
using System.IO.Pipes;
using System.Text;
using System.Text.Json;
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Models;

namespace Welvidex.Updater.Service.Services.Requests;

internal class NamedPipeServer
{
    private readonly ILogger<NamedPipeServer> _logger;
    private readonly RequestDispatcher _requestDispatcher;
    /// <summary>
    /// Stays null until StartAsync assigns it, which is why Stop uses a null-conditional call.
    /// </summary>
    private CancellationTokenSource _cancellationTokenSource = null!;

    // Cached JSON serializer options for better performance
    private static readonly JsonSerializerOptions _jsonOptions = new()
    {
        PropertyNamingPolicy = JsonNamingPolicy.CamelCase
    };

    public NamedPipeServer(ILogger<NamedPipeServer> logger, RequestDispatcher requestDispatcher)
    {
        _logger = logger;
        _requestDispatcher = requestDispatcher;
    }

    public async Task StartAsync(CancellationToken cancellationToken)
    {
        // The linked source lets either the caller's token or Stop end the accept loop and any
        // wait in progress.
        _cancellationTokenSource = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);

        _logger.LogInformation("Starting named pipe server on {PipeName}", UpdaterConstants.PIPE_NAME);

        while (!_cancellationTokenSource.Token.IsCancellationRequested)
        {
            NamedPipeServerStream? pipeServer = null;

            try
            {
                // Allowing the maximum number of instances lets this loop create a new listening
                // stream while earlier handlers still hold connected ones.
                pipeServer = new NamedPipeServerStream(
                    UpdaterConstants.PIPE_NAME,
                    PipeDirection.InOut,
                    NamedPipeServerStream.MaxAllowedServerInstances,
                    PipeTransmissionMode.Byte,
                    PipeOptions.Asynchronous);

                _logger.LogInformation("Waiting for client connection...");

                await pipeServer.WaitForConnectionAsync(_cancellationTokenSource.Token);

                _logger.LogInformation("Client connected, handling request...");

                // Handle the request in a background task
                var pipeForHandler = pipeServer;
                // Clearing the local keeps the catch block below from disposing a stream that the
                // background handler now owns and disposes in its own finally.
                pipeServer = null; // Transfer ownership to the handler

                // The handler task is not awaited. The token passed to Task.Run only stops the
                // task from starting if cancellation already happened, and it does not abort a
                // handler that is already running.
                _ = Task.Run(async () =>
                {
                    try
                    {
                        await HandleClientRequestAsync(pipeForHandler);
                    }
                    catch (Exception ex)
                    {
                        _logger.LogError(ex, "Unhandled exception in client request handler");
                    }
                    finally
                    {
                        try
                        {
                            pipeForHandler.Dispose();
                        }
                        catch (Exception ex)
                        {
                            _logger.LogError(ex, "Error disposing pipe");
                        }
                    }
                }, _cancellationTokenSource.Token);
            }
            catch (OperationCanceledException)
            {
                break;
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, "Error in named pipe server");

                if (pipeServer != null)
                {
                    pipeServer.Dispose();
                }

                // The one-second pause keeps repeated failures from spinning the loop.
                // Cancellation during this delay is outside the try, so it leaves StartAsync as an
                // exception instead of reaching the stop log.
                await Task.Delay(1000, _cancellationTokenSource.Token);
            }
        }

        _logger.LogInformation("Named pipe server stopped");
    }

    private async Task HandleClientRequestAsync(NamedPipeServerStream pipeServer)
    {
        try
        {
            // Check that the client is still connected before proceeding
            if (!pipeServer.IsConnected)
            {
                _logger.LogInformation("Skipping client request handling - server is shutting down");
                return;
            }

            // Add a timeout for client operations (30 seconds should be plenty)
            using var cts = new CancellationTokenSource(30000);

            // Read request length with cancellation support
            var lengthBuffer = new byte[4];
            // The 30-second timeout covers reading, validation, writing and the closing delay, but
            // not DispatchAsync, which gets no token. ReadExactlyAsync throws if the client
            // disconnects before all four bytes arrive.
            await pipeServer.ReadExactlyAsync(lengthBuffer, 0, 4, cts.Token);
            // BitConverter uses the machine's byte order, so the client must frame lengths the
            // same way. On a little-endian machine the bytes 16,0,0,0 give 16. A set high bit
            // gives a negative value, which the range check below rejects.
            var messageLength = BitConverter.ToInt32(lengthBuffer, 0);

            // Validate message length (prevent DoS attacks)
            if (messageLength <= 10 || messageLength > 1024 * 1024) // Max 1MB
            {
                // Lengths from 0 to 10 and anything above 1,048,576 get an error reply. The
                // smallest length accepted is 11.
                _logger.LogWarning("Invalid message length: {Length}", messageLength);
                await SendErrorResponse(pipeServer, "Invalid message length", cts.Token);
                return;
            }

            // Read request message with cancellation support
            var messageBuffer = new byte[messageLength];
            await pipeServer.ReadExactlyAsync(messageBuffer, 0, messageLength, cts.Token);

            var jsonRequest = "";
            try
            {
                jsonRequest = Encoding.UTF8.GetString(messageBuffer);
            }

            catch (Exception ex)
            {
                _logger.LogError(ex, "Failed to decode UTF-8 message");
                await SendErrorResponse(pipeServer, "Invalid message encoding", cts.Token);
                return;
            }

            // Validate JSON structure before deserialization
            if (!IsValidJsonStructure(jsonRequest))
            {
                _logger.LogWarning("Invalid JSON structure received");
                await SendErrorResponse(pipeServer, "Invalid JSON structure", cts.Token);
                return;
            }

            // Check for null bytes or control characters that could cause issues
            if (ContainsDangerousCharacters(jsonRequest))
            {
                _logger.LogWarning("Request contains dangerous characters");
                await SendErrorResponse(pipeServer, "Invalid request format", cts.Token);
                return;
            }

            // The whole request text is logged at information level.
            _logger.LogInformation("Received request: {Request}", jsonRequest);

            // Dispatch the request
            var response = await _requestDispatcher.DispatchAsync(jsonRequest);

            // Send response with cancellation support
            var responseJson = JsonSerializer.Serialize(response, _jsonOptions);
            // The reply uses the same framing as the request: the byte count, not the character
            // count, goes into the 4-byte prefix.
            var responseBytes = Encoding.UTF8.GetBytes(responseJson);
            var responseLengthBytes = BitConverter.GetBytes(responseBytes.Length);

            // Write response length and response
            await pipeServer.WriteAsync(responseLengthBytes, 0, 4, cts.Token);
            await pipeServer.WriteAsync(responseBytes, 0, responseBytes.Length, cts.Token);
            await pipeServer.FlushAsync(cts.Token);

            // After the flush, the short delay keeps the stream open briefly before the caller's
            // finally disposes it.
            _logger.LogInformation("Sent response: {Response}", responseJson);

            // Allow time for response to be fully transmitted
            await Task.Delay(100, cts.Token);
        }
        catch (OperationCanceledException)
        {
            // Reached when the 30-second timeout expires during a read, write or the final delay.
            _logger.LogWarning("Client request handling cancelled");
        }
        catch (IOException ioEx)
        {
            _logger.LogWarning(ioEx, "IO error handling client request");
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Unexpected error handling client request");
        }
    }

    /// <summary>
    /// Only checks that the trimmed text is wrapped in braces and that braces outside string
    /// literals balance, so malformed JSON with balanced braces still passes. For example,
    /// {"a":"}"} ignores the quoted brace and ends with a count of zero, so it returns true.
    /// </summary>
    private static bool IsValidJsonStructure(string json)
    {
        if (string.IsNullOrWhiteSpace(json))
            return false;

        // Basic JSON structure validation
        var trimmed = json.Trim();

        // Must start with { and end with }
        if (!trimmed.StartsWith('{') || !trimmed.EndsWith('}'))
            return false;

        // Check for balanced braces (basic validation)
        var braceCount = 0;
        var inString = false;
        var previous = '\0';

        for (int i = 0; i < trimmed.Length; i++)
        {
            var c = trimmed[i];

            // A quote counts as a string boundary only when the previous character is not an
            // escaping backslash.
            if (c == '"' && previous != '\\')
            {
                inString = !inString;
            }
            else if (!inString)
            {
                if (c == '{') braceCount++;
                else if (c == '}') braceCount--;

                // Any point where closing braces outnumber opening ones fails at once, so }{ is
                // rejected even though its final count would be zero.
                if (braceCount < 0)
                    return false; // More closing than opening braces
            }

            // After a backslash pair, previous becomes '\0'. That way, in "x\\" the closing quote
            // still ends the string.
            previous = previous == '\\' && c == '\\' ? '\0' : c; // an escaped backslash escapes nothing
        }

        return braceCount == 0; // All braces should be balanced
    }

    /// <summary>
    /// Space, tab, newline and carriage return are allowed. Any other character that char.IsControl
    /// reports, including '\0', makes this return true at the first occurrence.
    /// </summary>
    private static bool ContainsDangerousCharacters(string input)
    {
        // Check for null bytes and other control characters that could be problematic
        foreach (char c in input)
        {
            // Allow common whitespace but reject other control characters
            if (c != ' ' && c != '\t' && c != '\n' && c != '\r' && char.IsControl(c))
            {
                return true;
            }

            // Specifically check for null bytes which can break parsing
            if (c == '\0')
            {
                return true;
            }
        }

        return false;
    }

    /// <summary>
    /// The anonymous object is serialized with default options, and its property names are already
    /// lower-case. Write failures are swallowed because the caller returns straight afterwards and
    /// the stream is then disposed.
    /// </summary>
    private static async Task SendErrorResponse(NamedPipeServerStream pipeServer, string errorMessage, CancellationToken cancellationToken)
    {
        try
        {
            var errorResponse = new
            {
                success = false,
                error = errorMessage
            };

            var responseJson = JsonSerializer.Serialize(errorResponse);
            var responseBytes = Encoding.UTF8.GetBytes(responseJson);
            var responseLengthBytes = BitConverter.GetBytes(responseBytes.Length);

            await pipeServer.WriteAsync(responseLengthBytes, 0, 4, cancellationToken);
            await pipeServer.WriteAsync(responseBytes, 0, responseBytes.Length, cancellationToken);
            await pipeServer.FlushAsync(cancellationToken);
        }
        catch
        {
            // Ignore errors when sending error response
        }
    }

    /// <summary>
    /// Cancelling ends the accept loop, but handlers already running continue until their own
    /// timeout or completion.
    /// </summary>
    public void Stop()
    {
        _cancellationTokenSource?.Cancel();
    }
}
