using System.Diagnostics;

namespace WelbeRa;

internal static class Security
{
    /// <summary>The logon session this watcher runs in: one watcher and one pipe per user session.</summary>
    public static int SessionId => Process.GetCurrentProcess().SessionId;
}
