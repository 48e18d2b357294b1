/*
 * Keeps the current user's Windows Run registry entry pointing at this process's executable, but
 * only when that executable lies under an accepted installation folder.
 * IsRunningFromInstallationPath decides this with a case-insensitive prefix match of the
 * executable's directory against two candidate roots, and EnsureAutoStart calls it before writing
 * anything. EnsureAutoStart and RemoveAutoStart both open the HKCU key as writable and turn every
 * exception into a warning log, so callers never see registry failures.
 */
using System.Diagnostics;
using System.IO;
using Microsoft.Extensions.Logging;
using Microsoft.Win32;
using Welvidex.Updater.Core.Constants;


namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Implémentation Windows du gestionnaire d'auto-démarrage via le Registry Run key.
/// </summary>
/// <remarks>
/// Constructeur principal. Le <see cref="ILogger{WindowsAutoStartManager}"/> est injecté.
/// </remarks>
/// <param name="logger">Logger typé pour cette classe.</param>
#pragma warning disable CA1416, CA1861 // Windows-only, constantes au lieu d'arrays static readonly
internal partial class WindowsAutoStartManager(ILogger<WindowsAutoStartManager> logger) : IAutoStartManager
{
    /// <inheritdoc/>
    public bool IsRunningFromInstallationPath(string executablePath)
    {
        if (string.IsNullOrWhiteSpace(executablePath))
        {
            LogCannotVerifySelfExePathIsEmptyOrNull();
            return false;
        }

        // Trailing separators are trimmed so both sides of the prefix tests compare in the same
        // form; for example "C:\Apps\Tool\x.exe" yields "C:\Apps\Tool".
        var exeDir = Path.GetDirectoryName(executablePath)?.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
        var commonProgramFiles = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles);
        if (!string.IsNullOrWhiteSpace(commonProgramFiles))
        {
            // Takes the parent of the Common Files folder, so with "C:\Program Files\Common Files"
            // the accepted root becomes "C:\Program Files", which covers any application installed
            // there.
            var commonProgramFilesTrimmed = Path.GetDirectoryName(commonProgramFiles)?.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
            if (exeDir!.StartsWith(commonProgramFilesTrimmed!, StringComparison.OrdinalIgnoreCase))
            {
                return true;
            }
        }

        // BaseDirectory normally ends with a separator, so GetDirectoryName returns the base
        // directory itself rather than its parent, and an executable under the application's own
        // folder counts as installed.
        var filesDir = Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory)?.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
        if (exeDir!.StartsWith(filesDir!, StringComparison.OrdinalIgnoreCase))
        {
            return true;
        }

        LogExecutablePathIsOutsideInstallDirectory(exeDir);
        return false;
    }

    /// <inheritdoc/>
    public void EnsureAutoStart()
    {
        try
        {
            // The path of the running process is what gets registered, so the Run entry launches
            // this same executable at logon.
            var tray = Environment.ProcessPath;
            if (string.IsNullOrWhiteSpace(tray))
            {
                LogAssociatedTrayExecutableNotFoundAutoStartCannotBe();
                return;
            }

            // Registration is refused for copies run from elsewhere, such as a build output
            // folder, so they do not overwrite the entry of the installed copy.
            if (!IsRunningFromInstallationPath(tray))
            {
                LogServiceIsNotRunningFromInstallDirectoryRegistrationSkipped();
                return;
            }

            using var key = Registry.CurrentUser.OpenSubKey(UpdaterConstants.AUTORUN_REGISTRY_KEY, true);
            if (key is null)
            {
                LogCannotOpenRegistryKeyHkcuSoftwareMicrosoftWindows();
                return;
            }

            var currentValue = key.GetValue(UpdaterConstants.AUTORUN_ENTRY_NAME)?.ToString();
            // The value is written only when it is missing or differs, ignoring case, so repeated
            // calls do not rewrite the registry or log each time.
            if (string.IsNullOrWhiteSpace(currentValue) || !currentValue.Equals(tray, StringComparison.OrdinalIgnoreCase))
            {
                key.SetValue(UpdaterConstants.AUTORUN_ENTRY_NAME, tray);
                LogAutoStartRegisteredForProcess(tray);
            }
        }
        catch (Exception ex)
        {
            LogFailedToEnsureAutoStartRegistration(ex);
        }
    }

    /// <summary>
    /// Reads the application path from the HKLM uninstall entry; a missing key, a missing value or
    /// any exception all yield null.
    /// </summary>
    private static string? GetInstallDirectoryExePath()
    {
        try
        {
            using var uninstallKey = Registry.LocalMachine.OpenSubKey(Constants.InnoSetupRegistryPath);
            return uninstallKey?.GetValue(Constants.AppPathValueName)?.ToString();
        }
        catch
        {
            return null;
        }
    }

    /// <inheritdoc/>
    public void RemoveAutoStart()
    {
        try
        {
            using var key = Registry.CurrentUser.OpenSubKey(UpdaterConstants.AUTORUN_REGISTRY_KEY, true);
            if (key is not null)
            {
                // Passing false makes a missing value a no-op instead of an error, so the removal
                // is logged even when no entry existed.
                key.DeleteValue(UpdaterConstants.AUTORUN_ENTRY_NAME, false);
                LogAutoStartRegistrationRemoved();
            }
        }
        catch (Exception ex)
        {
            LogFailedToRemoveAutoStartRegistration(ex);
        }
    }
}

internal partial class WindowsAutoStartManager
{
    [LoggerMessage(Level = LogLevel.Debug, Message = "Impossible de vérifier le chemin d'exécution: le chemin est vide ou null")]
    partial void LogCannotVerifySelfExePathIsEmptyOrNull();

    [LoggerMessage(Level = LogLevel.Debug, Message = "Le chemin d'exécution '{ExeDir}' est en dehors du répertoire d'installation")]
    partial void LogExecutablePathIsOutsideInstallDirectory(string exeDir);

    [LoggerMessage(Level = LogLevel.Information, Message = "Impossible de trouver l'exécutable du tray associé. L'auto-démarrage ne peut pas être configuré.")]
    partial void LogAssociatedTrayExecutableNotFoundAutoStartCannotBe();

    [LoggerMessage(Level = LogLevel.Information, Message = "Le service ne s'exécute pas depuis le répertoire d'installation. L'auto-démarrage n'est pas enregistré.")]
    partial void LogServiceIsNotRunningFromInstallDirectoryRegistrationSkipped();

    [LoggerMessage(Level = LogLevel.Debug, Message = "Impossible d'ouvrir la clé de registre HKCU\\\\Software\\\\Microsoft\\\\Windows\\\\CurrentVersion\\\\Run")]
    partial void LogCannotOpenRegistryKeyHkcuSoftwareMicrosoftWindows();

    [LoggerMessage(Level = LogLevel.Information, Message = "Auto-démarrage enregistré pour {Process}")]
    partial void LogAutoStartRegisteredForProcess(string process);

    [LoggerMessage(Level = LogLevel.Warning, Message = "Échec de l'enregistrement de l'auto-démarrage")]
    partial void LogFailedToEnsureAutoStartRegistration(Exception ex);

    [LoggerMessage(Level = LogLevel.Information, Message = "Auto-démarrage supprimé")]
    partial void LogAutoStartRegistrationRemoved();

    [LoggerMessage(Level = LogLevel.Warning, Message = "Échec de la suppression de l'enregistrement de l'auto-démarrage")]
    partial void LogFailedToRemoveAutoStartRegistration(Exception ex);
}
