// Stand-in part of Welvidex.Protection.Managed: the floating licence servers registered for one licence
// system, kept in a file under the user's local application data. A test checkout is refused, because
// the stand-in has no licence server to check a licence out of.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using resourcesGui.Network;

namespace Welvidex.Protection.Managed
{
    internal class FloatingServerStore
    {
        private class FloatingServer : IFloatingServerPortData
        {
            public string Server { get; set; }
            public string Port { get; set; }
            public string ExtraData => string.Empty;
        }

        private readonly string path;
        private readonly string systemName;

        public FloatingServerStore(string systemName)
        {
            this.systemName = systemName;
            path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Welvidex", "Protection", systemName + "FloatingServers.txt");
        }

        public IEnumerable<IFloatingServerData> GetFloatingServers()
        {
            if (!File.Exists(path))
            {
                return new List<IFloatingServerData>();
            }
            return File.ReadAllLines(path).Select(line => line.Split(';'))
                .Select(parts => new FloatingServer { Server = parts[0], Port = parts.Length > 1 ? parts[1] : string.Empty })
                .ToList();
        }

        public bool Register(string serverName, string port, bool overwrite, bool testCheckout, out string error)
        {
            error = null;
            if (testCheckout)
            {
                error = $"Test checkout from {serverName}:{port} refused: the {systemName} licence server stand-in grants no licence.";
                return false;
            }
            var servers = GetFloatingServers().ToList();
            if (servers.Any(s => Matches(s, serverName, port)) && !overwrite)
            {
                error = $"{serverName}:{port} is already registered.";
                return false;
            }
            Save(servers.Where(s => !Matches(s, serverName, port)).Append(new FloatingServer { Server = serverName, Port = port }));
            return true;
        }

        /// <summary>An empty server name removes every server.</summary>
        public bool Unregister(string serverName, string port)
        {
            var servers = GetFloatingServers().ToList();
            Save(string.IsNullOrEmpty(serverName) ? Enumerable.Empty<IFloatingServerData>() : servers.Where(s => !Matches(s, serverName, port)));
            return true;
        }

        private static bool Matches(IFloatingServerData server, string serverName, string port)
        {
            return string.Equals(server.Server, serverName, StringComparison.OrdinalIgnoreCase) && ((server as IFloatingServerPortData)?.Port ?? string.Empty) == (port ?? string.Empty);
        }

        private void Save(IEnumerable<IFloatingServerData> servers)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllLines(path, servers.Select(s => s.Server + ";" + ((s as IFloatingServerPortData)?.Port ?? string.Empty)));
        }
    }
}
