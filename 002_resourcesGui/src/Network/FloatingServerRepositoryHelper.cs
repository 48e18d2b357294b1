/*
 * Adapts a set of optional callbacks to the toggleable floating-server repository interface. Each
 * method forwards to its callback and returns a neutral result when that callback is missing: no
 * servers for the query, and false for register, unregister and the in-use check. The repository
 * is enabled only when the get, register and unregister callbacks are all present; the in-use
 * callback is optional and does not affect this.
 */
using System.Collections.Generic;
using System.Linq;

namespace resourcesGui.Network
{
    public class FloatingServerRepositoryHelper : IToggleableFloatingServerRepository
    {
        public delegate IEnumerable<IFloatingServerData> GetFloatingServersCallback();
        public delegate bool RegisterFloatingServerCallback(string serverName, string port, bool overwrite, bool testCheckout, out string error);
        public delegate bool UnregisterFloatingServerCallback(string serverName, string port);
        public delegate bool IsServerInUseCallback(string serverName, string port);

        public bool IsEnabled { get { return isEnabled; } }
        public LicenseSystem Type { get { return type; } }

        public FloatingServerRepositoryHelper(
            LicenseSystem type,
            GetFloatingServersCallback getFloatingServersCallback = null,
            RegisterFloatingServerCallback registerFloatingServerCallback = null,
            UnregisterFloatingServerCallback unregisterFloatingServerCallback = null,
            IsServerInUseCallback isServerInUseCallback = null)
        {
            // Example: passing only the get and register callbacks leaves IsEnabled false, so
            // FloatingServerWorkflow skips this repository when applying.
            isEnabled = getFloatingServersCallback != null &&
                        registerFloatingServerCallback != null &&
                        unregisterFloatingServerCallback != null;
            this.type = type;
            this.getFloatingServersCallback = getFloatingServersCallback;
            this.registerFloatingServerCallback = registerFloatingServerCallback;
            this.unregisterFloatingServerCallback = unregisterFloatingServerCallback;
            this.isServerInUseCallback = isServerInUseCallback;
        }

        public IEnumerable<IFloatingServerData> GetFloatingServers()
        {
            // A callback that returns null is also treated as an empty list.
            return getFloatingServersCallback?.Invoke() ?? Enumerable.Empty<IFloatingServerData>();
        }

        public bool RegisterFloatingServer(string serverName, string port, bool overwrite, bool testCheckout, out string error)
        {
            // Assigned first because an out parameter must be set on every path; with no callback,
            // the caller gets false and an empty error.
            error = string.Empty;
            return registerFloatingServerCallback?.Invoke(serverName, port, overwrite, testCheckout, out error) ?? false;
        }

        public bool UnregisterFloatingServer(string serverName, string port)
        {
            return unregisterFloatingServerCallback?.Invoke(serverName, port) ?? false;
        }

        public bool IsServerInUse(string serverName, string port)
        {
            // A missing callback reports the server as not in use, so FloatingServerManager never
            // blocks a deletion for this repository.
            return isServerInUseCallback?.Invoke(serverName, port) ?? false;
        }

        private readonly bool isEnabled;
        private readonly LicenseSystem type;

        private readonly GetFloatingServersCallback getFloatingServersCallback;
        private readonly RegisterFloatingServerCallback registerFloatingServerCallback;
        private readonly UnregisterFloatingServerCallback unregisterFloatingServerCallback;
        private readonly IsServerInUseCallback isServerInUseCallback;
    }
}
