namespace WelbeRa;

internal static class LogWatcher
{
    public static void Trace(string message)
    {
        System.Diagnostics.Trace.WriteLine($"{DateTime.Now:u} WelbeRa{message}");
    }
}
