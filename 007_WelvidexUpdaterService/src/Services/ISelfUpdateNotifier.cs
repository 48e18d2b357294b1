namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Defines the contract for notifying the service about the completion
/// of a self-update operation.
/// </summary>
internal interface ISelfUpdateNotifier
{
    /// <summary>
    /// Triggers an immediate check for pending self-updates.
    /// </summary>
    void TriggerSelfUpdateCheck();
}
