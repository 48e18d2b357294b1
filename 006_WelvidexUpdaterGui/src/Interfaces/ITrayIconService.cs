namespace Welvidex.Updater.Gui.Interfaces;

/// <summary>
/// The tray icon as the service sees it: status, running operations, balloons and the manager window.
/// </summary>
internal interface ITrayIconService
{
    void Initialize();

    void UpdateStatus(TrayIconStatus status, string? productName = null, int? progress = null);

    void UpdateOperations(IEnumerable<TrayIconOperation> operations);

    void ShowBalloonNotification(string title, string message);

    void ShowBalloonNotificationWithCallback(string title, string message, Action onClicked);

    bool IsManagerWindowOpen { get; }

    void ShowManagerWindow();

    void Dispose();
}
