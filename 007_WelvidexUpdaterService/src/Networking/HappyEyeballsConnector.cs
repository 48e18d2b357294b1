using System.Net;
using System.Net.Sockets;
using System.Threading;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Networking;

/// <summary>
/// Implements RFC 8305 Happy Eyeballs v2 for HTTP connections.
/// Resolves both IPv4 and IPv6 addresses, then races connection attempts
/// with interleaved 250ms stagger, selecting the first successful connection.
/// </summary>
internal sealed class HappyEyeballsConnector
{
    // RFC 8305 recommended connection attempt delay
    private const int ConnectionAttemptDelayMs = 250;

    // Cache IP addresses for 5 minutes before re-resolving
    private const int AddressCacheMinutes = 5;

    private readonly ILogger _logger;
    private readonly TimeSpan _connectTimeout;

    // Per-host address cache with expiry, avoids DNS lookup on every connection attempt.
    private static readonly System.Collections.Concurrent.ConcurrentDictionary<string, CachedAddress> _addressCache = new();

    public HappyEyeballsConnector(ILogger logger, TimeSpan connectTimeout)
    {
        _logger = logger;
        _connectTimeout = connectTimeout;
    }

    /// <summary>
    /// Connect callback for SocketsHttpHandler - resolves hostname to IP and races
    /// IPv4/IPv6 connections using Happy Eyeballs v2 algorithm.
    /// </summary>
    public async ValueTask<System.IO.Stream> ConnectAsync(
        SocketsHttpConnectionContext context,
        CancellationToken cancellationToken)
    {
        var endpoint = context.DnsEndPoint;
        var host = endpoint.Host;
        var port = endpoint.Port;

        using var cts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);
        cts.CancelAfter(_connectTimeout);

        // Try cached IP first, avoids DNS lookup if we recently resolved this host
        var cached = await TryConnectCachedAsync(host, port, cts.Token).ConfigureAwait(false);
        if (cached != null)
            return new NetworkStream(cached, ownsSocket: true);

        // Resolve DNS once; pass result into the race to avoid a second lookup
        var addresses = await ResolveDnsAsync(host, cts.Token).ConfigureAwait(false);
        if (addresses.Length == 0)
            throw new System.Net.Sockets.SocketException((int)SocketError.HostNotFound); // WSAHOST_NOT_FOUND

        var interleaved = InterleaveAddresses(addresses);
        _logger.LogInformation("[HappyEyeballs] {Host}:{Port}: {Count} addresses ({V6} IPv6, {V4} IPv4)",
            host, port, interleaved.Length,
            interleaved.Count(a => a.AddressFamily == AddressFamily.InterNetworkV6),
            interleaved.Count(a => a.AddressFamily == AddressFamily.InterNetwork));

        // Race candidates; the first successful connection wins.
        var (socket, address) = await RaceConnectionsAsync(interleaved, port, cts.Token).ConfigureAwait(false);

        // Cache the IP that won
        EvictExpiredCacheEntries();
        _addressCache[host] = new CachedAddress(address, DateTimeOffset.UtcNow.AddMinutes(AddressCacheMinutes));

        _logger.LogInformation("[HappyEyeballs] Connected to {Host} via {Address} ({AddressType})",
            host, address, address.AddressFamily == AddressFamily.InterNetworkV6 ? "IPv6" : "IPv4");

        return new NetworkStream(socket, ownsSocket: true);
    }

    private async Task<Socket?> TryConnectCachedAsync(string host, int port, CancellationToken cancellationToken)
    {
        if (!_addressCache.TryGetValue(host, out var cached))
            return null;

        if (DateTimeOffset.UtcNow >= cached.ExpiresAt)
        {
            _addressCache.TryRemove(host, out _);
            return null;
        }

        var socket = new Socket(cached.Address.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
        socket.NoDelay = true;
        try
        {
            using var connectCts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);
            connectCts.CancelAfter(500); // Short 500ms timeout for cached attempt
            await socket.ConnectAsync(new IPEndPoint(cached.Address, port), connectCts.Token).ConfigureAwait(false);
            _logger.LogInformation("[HappyEyeballs] Cache hit: connected to {Host} via cached {Address} ({AddressType})",
                host, cached.Address, cached.Address.AddressFamily == AddressFamily.InterNetworkV6 ? "IPv6" : "IPv4");
            return socket;
        }
        catch
        {
            socket.Dispose();
            _addressCache.TryRemove(host, out _);
            _logger.LogInformation("[HappyEyeballs] Cached address {Address} failed for {Host}, re-resolving", cached.Address, host);
            return null;
        }
    }

    // Trimming expired entries every time a new resolution is cached keeps the dictionary bounded to around five minutes of unique hosts.
    private static void EvictExpiredCacheEntries()
    {
        var now = DateTimeOffset.UtcNow;
        foreach (var kvp in _addressCache)
        {
            if (now >= kvp.Value.ExpiresAt)
                _addressCache.TryRemove(kvp.Key, out _);
        }
    }

    private async Task<IPAddress[]> ResolveDnsAsync(string host, CancellationToken cancellationToken)
    {
        // If already an IP literal, return it directly - no DNS needed
        if (IPAddress.TryParse(host, out var literal))
            return [literal];

        var sw = System.Diagnostics.Stopwatch.StartNew();
        try
        {
            var hostEntry = await Dns.GetHostEntryAsync(host, cancellationToken).ConfigureAwait(false);
            sw.Stop();
            _logger.LogInformation("[HappyEyeballs] DNS resolved {Host} in {Ms}ms: {Addresses}",
                host, sw.ElapsedMilliseconds, string.Join(", ", hostEntry.AddressList.Select(a => a.ToString())));
            return hostEntry.AddressList;
        }
        catch (Exception ex) when (ex is not OperationCanceledException)
        {
            sw.Stop();
            _logger.LogError(ex, "[HappyEyeballs] DNS resolution failed for {Host} after {Ms}ms", host, sw.ElapsedMilliseconds);
            throw;
        }
    }

    /// <summary>
    /// Interleaves IPv6 and IPv4 addresses per RFC 8305 Section 4:
    /// "The client will sort the address list with the preferred address family
    /// first, then alternate between the two address families."
    /// </summary>
    internal static IPAddress[] InterleaveAddresses(IPAddress[] addresses)
    {
        var ipv6 = addresses.Where(a => a.AddressFamily == AddressFamily.InterNetworkV6).ToArray();
        var ipv4 = addresses.Where(a => a.AddressFamily == AddressFamily.InterNetwork).ToArray();

        var result = new IPAddress[ipv6.Length + ipv4.Length];
        int max = Math.Min(ipv6.Length, ipv4.Length);

        for (int i = 0; i < max; i++)
        {
            result[i * 2] = ipv6[i];
            result[i * 2 + 1] = ipv4[i];
        }

        if (ipv6.Length > max)
            ipv6.AsSpan(max).CopyTo(result.AsSpan(max * 2));
        else if (ipv4.Length > max)
            ipv4.AsSpan(max).CopyTo(result.AsSpan(max * 2));

        return result;
    }

    /// <summary>
    /// Races connection attempts across resolved addresses with RFC 8305 staggered starts.
    /// The first successful connection wins; all other attempts are cancelled.
    /// </summary>
    private async Task<(Socket Socket, IPAddress Address)> RaceConnectionsAsync(
        IPAddress[] addresses, int port, CancellationToken cancellationToken)
    {
        using var cts = CancellationTokenSource.CreateLinkedTokenSource(cancellationToken);
        var tasks = new List<Task<(Socket, IPAddress)>>();
        var activeTasks = new List<Task<(Socket, IPAddress)>>();
        int nextIndex = 0;
        Task<(Socket, IPAddress)>? winner = null;

        while (winner == null && (nextIndex < addresses.Length || activeTasks.Count > 0))
        {
            cancellationToken.ThrowIfCancellationRequested();

            // Start next connection attempt if there are addresses to try
            if (nextIndex < addresses.Length)
            {
                var address = addresses[nextIndex];
                var index = nextIndex;
                nextIndex++;

                var task = AttemptConnectionAsync(address, port, index, cts.Token);
                tasks.Add(task);
                activeTasks.Add(task);
            }

            // Wait for either a connection attempt to complete or the attempt delay
            var completedTask = Task.WhenAny(activeTasks);

            if (nextIndex < addresses.Length)
            {
                var timeout = Task.Delay(ConnectionAttemptDelayMs, cts.Token);

                var first = await Task.WhenAny(completedTask, timeout).ConfigureAwait(false);

                // Timeout fired - RFC 8305 says start the next attempt immediately
                if (first != completedTask)
                    continue;
            }

            // A connection attempt completed
            var result = await completedTask.ConfigureAwait(false);
            if (result.IsCompletedSuccessfully) // Success
            {
                winner = result;
            }
            else
            {
                // This attempt failed, remove and try the next one
                activeTasks.Remove(result);
            }
        }

        // Cancel remaining attempts
        await cts.CancelAsync().ConfigureAwait(false);

        if (winner == null)
        {
            cancellationToken.ThrowIfCancellationRequested();
            var errors = tasks.Where(t => t.IsFaulted).SelectMany(t => t.Exception!.InnerExceptions).ToList();
            throw new AggregateException("All connection attempts failed", errors);
        }

        // Dispose the sockets of other attempts that also connected
        foreach (var task in tasks)
        {
            if (task != winner && task.IsCompletedSuccessfully)
                task.Result.Item1.Dispose();
        }

        return winner.Result;
    }

    private async Task<(Socket Socket, IPAddress Address)> AttemptConnectionAsync(
        IPAddress address, int port, int attemptIndex, CancellationToken cancellationToken)
    {
        var family = address.AddressFamily == AddressFamily.InterNetworkV6 ? "IPv6" : "IPv4";

        _logger.LogInformation("[HappyEyeballs] Attempt #{Index}: connecting to {Address} ({Family})",
            attemptIndex, address, family);

        var socket = new Socket(address.AddressFamily, SocketType.Stream, ProtocolType.Tcp);
        socket.NoDelay = true;

        try
        {
            await socket.ConnectAsync(new IPEndPoint(address, port), cancellationToken).ConfigureAwait(false);

            return (socket, address);
        }
        catch (OperationCanceledException)
        {
            socket.Dispose();
            throw;
        }
        catch (Exception ex)
        {
            socket.Dispose();
            var errorCode = ex is SocketException se ? se.SocketErrorCode.ToString() : ex.GetType().Name;
            _logger.LogInformation("[HappyEyeballs] Attempt #{Index}: {Address} ({Family}) failed - {Error}",
                attemptIndex, address, family, errorCode);
            throw;
        }
    }

    private sealed record CachedAddress(IPAddress Address, DateTimeOffset ExpiresAt);
}
