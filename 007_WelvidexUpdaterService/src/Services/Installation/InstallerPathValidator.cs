namespace Welvidex.Updater.Service.Services.Installation
{
    /// <summary>
    /// Shared path validation for installer process invocation.
    /// Prevents OS-level misinterpretation of process paths (e.g. cwd: @!c:)
    /// which is triggered when Environment.CurrentDirectory becomes a malformed
    /// string during Windows Service ↔ User Session IPC communication.
    /// </summary>
    internal static class InstallerPathValidator
    {
        /// <summary>
        /// Returns a safe working directory for InstallerProcess launches.
        /// Falls back to Environment.SystemDirectory if CurrentDirectory is clearly invalid.
        /// </summary>
        public static string GetSafeWorkingDirectory()
        {
            try
            {
            if (!string.IsNullOrWhiteSpace(Environment.CurrentDirectory))
            {
                    var fullPath = Path.IsPathRooted(Environment.CurrentDirectory)
                        ? Environment.CurrentDirectory
                        : Path.Combine(Environment.SystemDirectory, Environment.CurrentDirectory);

                    if (Directory.Exists(fullPath))
                    {
                        return fullPath;
                    }
                }
            }
            catch
            {
                // Silently fall through to safe fallback
            }

            return Environment.SystemDirectory;
        }
    }
}
