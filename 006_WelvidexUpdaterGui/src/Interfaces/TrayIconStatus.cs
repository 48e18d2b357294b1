namespace Welvidex.Updater.Gui.Interfaces;

/// <summary>
/// What the tray icon shows.
/// </summary>
internal enum TrayIconStatus
{
    Idle,
    UpdatesAvailable,
    Downloading,
    Installing,
}
