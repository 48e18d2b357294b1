using Welvidex.Updater.Core.Enums;

namespace Welvidex.Updater.Core.Interfaces
{
    /// <summary>
    /// Interface for managing manual update policies from GPO registry.
    /// Provides policy state reading and change monitoring capabilities.
    /// </summary>
    internal interface IManualUpdatePolicyProvider : IDisposable
    {
        /// <summary>
        /// Gets the currently stored policy mode without checking for changes
        /// </summary>
        /// <returns>The stored manual update policy mode</returns>
        ManualUpdatePolicyMode GetCurrentPolicy();

        /// <summary>
        /// Reads the current policy directly from registry (for initialization)
        /// </summary>
        /// <returns>The current manual update policy mode from registry</returns>
        ManualUpdatePolicyMode ReadCurrentPolicyFromRegistry();

        /// <summary>
        /// Pauses policy change monitoring (called during exit transitions)
        /// </summary>
        void PauseWatching();

        /// <summary>
        /// Resumes policy change monitoring (called when exit is cancelled)
        /// </summary>
        /// <param name="currentPolicy">The policy that was active when exit was requested</param>
        void ResumeWatching(ManualUpdatePolicyMode currentPolicy);

        /// <summary>
        /// Event raised when manual update policy changes
        /// </summary>
        event EventHandler<PolicyChangedEventArgs> PolicyChanged;
    }
}
