using Microsoft.Win32;

namespace WelbeRa;

internal static class StartupHandler
{
    private const string runKey = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Run";

    public static bool AddToStartup()
    {
        string assemblyPath = AssemblyPath;
        if (string.IsNullOrWhiteSpace(assemblyPath))
            return false;
        if (!File.Exists(assemblyPath))
            return false;

        string assemblyName = Path.GetFileNameWithoutExtension(assemblyPath);
        try
        {
            using var key = Registry.CurrentUser.OpenSubKey(runKey, true);
            if (key == null)
                return false;

            // get current path, if any
            //
            object value = key.GetValue(assemblyName);
            if (value == null || !assemblyPath.Equals(value.ToString(), StringComparison.OrdinalIgnoreCase))
                key.SetValue(assemblyName, assemblyPath);
        }
        catch
        {
            return false;
        }

        return true;
    }

    public static void RemoveFromStartup()
    {
        string assemblyPath = AssemblyPath;
        if (string.IsNullOrWhiteSpace(assemblyPath))
            return;
        if (!File.Exists(assemblyPath))
            return;

        string assemblyName = Path.GetFileNameWithoutExtension(assemblyPath);
        try
        {
            using var key = Registry.CurrentUser.OpenSubKey(runKey, true);
            if (key == null)
                return;
            
            object value = key.GetValue(assemblyName);
            if (value != null)
            {
                key.DeleteValue(assemblyName, false);
                LogWatcher.Trace($" * Removed '{assemblyName}' from startup");
            }
        }
        catch (Exception ex)
        {
            LogWatcher.Trace($" * Failed to remove from startup: {ex.Message}");
        }
    }
}
