using Microsoft.Extensions.Logging;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Gui.TrayIcon;

namespace Welvidex.Updater.Gui.Services;

/// <summary>
/// Notifications as balloons of the tray icon; a click on one runs the given action.
/// </summary>
internal class WindowsTrayNotificationService(
    ILogger<WindowsTrayNotificationService> logger,
    Func<TrayIconManager?> trayIconProvider,
    Action onNotificationClicked) : INotificationService
{
    public Task ShowNotificationAsync(string title, string message, NotificationType type)
    {
        var trayIcon = trayIconProvider();
        if (trayIcon is null)
        {
            logger.LogInformation("No tray icon for the {Type} notification {Title}: {Message}", type, title, message);
            return Task.CompletedTask;
        }

        trayIcon.ShowBalloonNotificationWithCallback(title, message, onNotificationClicked);
        return Task.CompletedTask;
    }
}
