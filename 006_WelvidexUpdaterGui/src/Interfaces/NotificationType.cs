namespace Welvidex.Updater.Gui.Interfaces;

internal enum NotificationType
{
    Information,
    Warning,
    Error,
}
