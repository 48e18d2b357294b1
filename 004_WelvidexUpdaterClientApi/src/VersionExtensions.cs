/*
 * Copies public versions into core models part by part; a FullVersion binds to the more specific
 * overload, so its build is kept.
 */
namespace Welvidex.Updater.ClientApi
{
    internal static class VersionExtensions
    {
        public static Core.Models.PartialVersion ToCore(this ClientApi.PartialVersion version) =>
            new(version.Major, version.Minor, version.Revision);

        public static Core.Models.FullVersion ToCore(this ClientApi.FullVersion version) =>
            new(version.Major, version.Minor, version.Revision, version.Build);
    }
}
