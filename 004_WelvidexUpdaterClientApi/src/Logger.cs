using System;

namespace Welvidex.Updater.ClientApi
{
    /// <summary>
    /// Diagnostic log of the client library (debug output, like the rest of the library).
    /// </summary>
    internal static class Logger
    {
        public static void Log(string message)
        {
            System.Diagnostics.Debug.WriteLine($"[Welvidex.Updater.ClientApi] {message}");
        }
    }

    /// <summary>
    /// Reduces an exception to its type and message for the log, without the stack trace.
    /// </summary>
    internal static class LogSanitizer
    {
        public static string SanitizeException(Exception exception)
        {
            return $"{exception.GetType().Name}: {exception.Message}";
        }
    }
}
