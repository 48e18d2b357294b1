namespace Welvidex.Updater.Core.Enums
{
    /// <summary>
    /// Defines different strategies for calculating target versions during update checks
    /// </summary>
    public enum UpdateStrategy
    {
        /// <summary>
        /// Major - Stop at major version (e.g., 1.0.0 -> 1.x.x)
        /// Only considers updates that increment the major version number
        /// </summary>
        Major,

        /// <summary>
        /// MajorMinor - Stop at minor version (e.g., 1.0.0 -> 1.1.x)
        /// Only considers updates that increment major or minor version numbers
        /// </summary>
        MajorMinor,

        /// <summary>
        /// MajorMinorPatch - Stop at patch version (e.g., 1.0.0 -> 1.0.1)
        /// Only considers updates that increment major, minor, or patch version numbers
        /// </summary>
        MajorMinorPatch,

        /// <summary>
        /// Latest - Get the absolute latest version
        /// Considers all updates regardless of major/minor/patch version changes
        /// </summary>
        Latest
    }
}
