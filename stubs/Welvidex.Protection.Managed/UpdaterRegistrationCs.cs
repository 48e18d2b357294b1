// Stand-in part of Welvidex.Protection.Managed: registration of the running licence tool with the
// Welvidex updater service, handed on to 004's WelvidexUpdaterApi.
using System;
using System.Reflection;
using Welvidex.Updater.ClientApi;

namespace Welvidex.Protection.Managed
{
    public static class UpdaterRegistrationCs
    {
        /// <summary>
        /// Registers the program (its executable as the anchor file, its assembly version) so the
        /// updater keeps it current; false when the service does not answer or refuses.
        /// </summary>
        public static bool RegisterWithUpdater()
        {
            var assembly = Assembly.GetEntryAssembly();
            var name = assembly?.GetName();
            var version = name?.Version ?? new Version(1, 0, 0, 0);
            return new WelvidexUpdaterApi().Register(name?.Name, "Welvidex License Utility",
                new FullVersion(version.Major, version.Minor, Math.Max(version.Build, 0), Math.Max(version.Revision, 0)), Environment.ProcessPath);
        }
    }
}
