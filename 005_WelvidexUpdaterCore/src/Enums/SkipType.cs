namespace Welvidex.Updater.Core.Enums
{
    /// <summary>
    /// Represents the type of skip action that can be performed on an update
    /// </summary>
    internal enum SkipType
    {
        /// <summary>
        /// Skip this specific update until a configured time has passed
        /// </summary>
        DeferUntilTime,

        /// <summary>
        /// Skip this particular build permanently
        /// </summary>
        SkipBuild,

        /// <summary>
        /// Never check for updates for this product again
        /// </summary>
        NeverForProduct
    }
}
