using System.Collections.Generic;
using resourcesGui;
using resourcesGui.Network;

namespace LicenseWizardExample
{
    /// <summary>
    /// The host's floating-server lists, kept in memory. A test checkout asks the licence server for
    /// a seat, which this stand-in always refuses; a registration without the test (force save) is
    /// stored.
    /// </summary>
    public class InMemoryServerRepositories : FloatingServerRepositoryProvider
    {
        public IFloatingServerRepository GetNetworkFlexeraServersManager() { return flex; }
        public IFloatingServerRepository GetNetworkCryptlexServersManager() { return cryptlex; }

        private readonly IFloatingServerRepository flex = Create(LicenseSystem.Flex);
        private readonly IFloatingServerRepository cryptlex = Create(LicenseSystem.Cryptlex);

        private static IFloatingServerRepository Create(LicenseSystem licenseSystem)
        {
            var servers = new List<ServerEntry>();
            return new FloatingServerRepositoryHelper(
                licenseSystem,
                () => servers,
                (string serverName, string port, bool overwrite, bool testCheckout, out string error) =>
                {
                    if (testCheckout)
                    {
                        error = "The licence server " + port + "@" + serverName + " refused the test checkout.";
                        return false;
                    }
                    if (overwrite)
                    {
                        servers.Clear();
                    }
                    servers.Add(new ServerEntry(serverName, port));
                    error = string.Empty;
                    return true;
                },
                // The workflow passes empty strings to clear the whole list before saving it again.
                (serverName, port) => servers.RemoveAll(s => serverName.Length == 0 || (s.Server == serverName && s.Port == port)) > 0 || serverName.Length == 0,
                // No seat is ever checked out, so no server is in use.
                (serverName, port) => false);
        }

        private class ServerEntry : IFloatingServerPortData
        {
            public ServerEntry(string server, string port) { Server = server; Port = port; }
            public string Server { get; }
            public string Port { get; }
            public string ExtraData { get { return null; } }
        }
    }
}
