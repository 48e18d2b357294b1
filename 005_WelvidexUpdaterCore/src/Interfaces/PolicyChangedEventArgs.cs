using Welvidex.Updater.Core.Enums;

namespace Welvidex.Updater.Core.Interfaces
{
    /// <summary>
    /// Event data of <see cref="IManualUpdatePolicyProvider.PolicyChanged"/>: the policy before and after the change.
    /// </summary>
    internal class PolicyChangedEventArgs : EventArgs
    {
        public PolicyChangedEventArgs(ManualUpdatePolicyMode previousMode, ManualUpdatePolicyMode newMode)
        {
            PreviousMode = previousMode;
            NewMode = newMode;
        }

        public ManualUpdatePolicyMode PreviousMode { get; }

        public ManualUpdatePolicyMode NewMode { get; }
    }
}
