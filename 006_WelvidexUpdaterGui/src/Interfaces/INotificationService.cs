namespace Welvidex.Updater.Gui.Interfaces;

/// <summary>
/// Shows a notification to the user.
/// </summary>
internal interface INotificationService
{
    Task ShowNotificationAsync(string title, string message, NotificationType type);
}
