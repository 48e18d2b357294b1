/*
 * Contracts for floating license servers. A provider hands out one repository per server kind.
 * Each repository lists its servers and registers, unregisters or checks servers by name and port.
 * A toggleable repository adds an on/off flag.
 */
using System.Collections.Generic;

namespace resourcesGui.Network
{
    public interface FloatingServerRepositoryProvider
    {
        IFloatingServerRepository GetNetworkFlexeraServersManager();
        IFloatingServerRepository GetNetworkCryptlexServersManager();
    }

    public interface IFloatingServerData
    {
        string Server { get; }
        string ExtraData { get; }
    }

    public interface IFloatingServerPortData : IFloatingServerData
    {
        string Port { get; }
    }

    public interface IFloatingServerRepository
    {
        LicenseSystem Type { get; }
        IEnumerable<IFloatingServerData> GetFloatingServers();
        /// <summary>
        /// The result is a bool, and the error text comes back through the out parameter, which any
        /// implementation must assign.
        /// </summary>
        bool RegisterFloatingServer(string serverName, string port, bool overwrite, bool testCheckout, out string error);
        bool UnregisterFloatingServer(string serverName, string port);
        bool IsServerInUse(string serverName, string port);
    }

    /// <summary>
    /// Extends a repository with an IsEnabled flag that callers can read.
    /// </summary>
    public interface IToggleableFloatingServerRepository : IFloatingServerRepository
    {
        bool IsEnabled { get; }
    }
}
