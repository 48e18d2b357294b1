namespace Welvidex.Updater.ClientApi
{
    /// <summary>
    /// Which updates the service may offer for a registered product.
    /// </summary>
    public enum UpdateStrategy
    {
        /// <summary>Updates within the same major version.</summary>
        Major,

        /// <summary>Updates within the same major and minor version.</summary>
        MajorMinor,

        /// <summary>New builds of the same major, minor and revision.</summary>
        MajorMinorPatch,

        /// <summary>Any newer version.</summary>
        Latest
    }
}
