namespace Welvidex.Updater.Service;

/// <summary>
/// Log message templates of the registry watcher.
/// </summary>
internal static class Messages
{
    public const string MsgRegistryChangeNotifyFailed = "Registry change notification failed for {Key} (error {ErrorCode})";

    public const string MsgRegistryKeyReadFailed = "Watching registry key {Key} ({SubKeyPath}) failed";
}
