namespace WelbeRa;

internal static class Constants
{
    // The pipe the DalvoVex.NamedUser client writes to: "<WatcherPipeName>_<session id>".
    public const string WatcherPipeName = "WelvidexLicensingPipe";
    public const string ArgumentIsSubprocess = "subprocess";
    public const string ArgumentRemoveFromStartup = "removefromstartup";
}
