using System.Diagnostics;
using Welvidex.Updater.Core.Constants;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Core.Utilities;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Infrastructure;

/// <summary>
/// Coordinates shadow-copy launching of the Welvidex Updater via a temporary
/// copy in %LOCALAPPDATA%\\Welvidex\\Updater\\shadow.
/// </summary>
internal static class ShadowCopyLauncher
{
    private const string ShadowDirectoryName = "shadow";
    private const string ShadowFlag          = "--shadow";
    internal const string WaitPidFlag        = "--wait-pid";
    internal const string ShowManagerFlag    = "--show-manager";
    private const int    ShadowStartVerifyMs = 2000;
    private const int    WaitForExitTimeoutMs = 30_000;
    private const int    StabilityCheckDelayMs = 1_000;
    private const int    MaxStabilityWaitMs    = 20_000;

    /// <summary>Returns the absolute path of the shadow directory (%LOCALAPPDATA%\Welvidex\Updater\shadow).</summary>
    public static string GetShadowDirectory() =>
        Path.Combine(
            Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
            "Welvidex", "Updater", ShadowDirectoryName);

    /// <summary>True when the supplied CLI args contain the <c>--shadow</c> flag.</summary>
    public static bool IsShadowMode(string[] args) =>
        args.Contains(ShadowFlag, StringComparer.OrdinalIgnoreCase);

    /// <summary>True when the supplied CLI args contain the <c>--show-manager</c> flag.</summary>
    public static bool IsShowManagerRequested(string[] args) =>
        args.Contains(ShowManagerFlag, StringComparer.OrdinalIgnoreCase);

    /// <summary>
    /// Runs the launcher logic. Returns:
    /// <list type="bullet">
    ///   <item><c>0</c> when the shadow process has been started, or an already running shadow
    ///   has been notified, and the caller should exit.</item>
    ///   <item><c>1</c> when the shadow process could not be started.</item>
    /// </list>
    /// </summary>
    /// <param name="logger">Console-side logger. File logging is unavailable in launcher mode.</param>
    public static int RunLauncher(ILogger logger)
    {
        var installDir = AppContext.BaseDirectory.TrimEnd(
            Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar);
        var shadowDir  = GetShadowDirectory();
        var shadowExe  = Path.Combine(shadowDir, "Welvidex.Updater.Gui.exe");
        var showManager = IsShowManagerRequested(Environment.GetCommandLineArgs());

        logger.LogInformation("Shadow launcher: install={Install}, shadow={Shadow}", installDir, shadowDir);

        // If --wait-pid is present, first wait for that process to exit so
        // its DLL handles are released before we copy.
        var waitPid = GetWaitPid();
        if (waitPid is not null)
        {
            WaitForProcessExit(waitPid.Value, logger);
        }

        // If a shadow instance is already running, do NOT copy on top of
        // its DLLs nor restart it: notify it about the new install and,
        // when requested, ask it to show its Manager UI.
        if (IsShadowRunning(shadowExe))
        {
            logger.LogInformation("Shadow already running — notifying it about the new install.");
            NotifyRunningShadow(logger);
            if (showManager)
            {
                SendShowManagerRequest(logger);
            }
            return 0;
        }

        if (!IsShadowUpToDate(installDir, shadowDir))
        {
            CopyToShadow(installDir, shadowDir, logger);
        }

        if (!StartShadow(shadowDir, showManager, logger))
        {
            logger.LogError("Could not start shadow process — caller exiting silently.");
            return 1;
        }
        logger.LogInformation("Shadow launcher done.");
        return 0;
    }

    /// <summary>
    /// Fast check: verify the Welvidex.Updater.Gui.exe file size matches between
    /// shadow and install. Returns true when a copy can be SKIPPED safely.
    /// </summary>
    /// <remarks>
    /// Besides the file size, the last-write-time is compared as well. Cheap check
    /// (just stat calls).
    /// </remarks>
    public static bool IsShadowUpToDate(string installDir, string shadowDir)
    {
        var installExe = Path.Combine(installDir, "Welvidex.Updater.Gui.exe");
        var shadowExe  = Path.Combine(shadowDir,  "Welvidex.Updater.Gui.exe");
        if (!File.Exists(shadowExe)) return false;
        try
        {
            var installInfo = new FileInfo(installExe);
            var shadowInfo  = new FileInfo(shadowExe);
            return installInfo.Length == shadowInfo.Length
                && installInfo.LastWriteTimeUtc == shadowInfo.LastWriteTimeUtc;
        }
        catch
        {
            return false; // any error ⇒ assume we need a fresh copy
        }
    }

    /// <summary>Extracts the PID argument immediately following the first <c>--wait-pid</c> occurrence, or <c>null</c>.</summary>
    private static int? GetWaitPid()
    {
        var args = Environment.GetCommandLineArgs();
        for (var i = 0; i < args.Length - 1; i++)
        {
            if (string.Equals(args[i], WaitPidFlag, StringComparison.OrdinalIgnoreCase)
                && int.TryParse(args[i + 1], out var pid))
            {
                return pid;
            }
        }
        return null;
    }

    /// <summary>
    /// Blocks (up to <see cref="WaitForExitTimeoutMs"/>) until the process with the given PID has
    /// exited, so its DLL handles are released before <see cref="CopyToShadow"/> overwrites them.
    /// No-op if the process is already gone.
    /// </summary>
    private static void WaitForProcessExit(int pid, ILogger logger)
    {
        try
        {
            using var parent = Process.GetProcessById(pid);
            logger.LogInformation("Shadow launcher: waiting for parent PID {Pid} to exit (up to 30s)...", pid);
            if (parent.WaitForExit(WaitForExitTimeoutMs))
            {
                logger.LogInformation("Shadow launcher: parent PID {Pid} exited cleanly — proceeding to copy.", pid);
            }
            else
            {
                logger.LogWarning("Shadow launcher: parent PID {Pid} did not exit within timeout — proceeding anyway.", pid);
            }
        }
        catch (ArgumentException)
        {
            // Parent already gone — nothing to wait for.
            logger.LogDebug("Shadow launcher: parent PID {Pid} not found — already exited.", pid);
        }
        catch (Exception ex)
        {
            logger.LogDebug(ex, "Shadow launcher: error while waiting for parent PID {Pid} — proceeding anyway.", pid);
        }
    }

    /// <summary>
    /// Best-effort: connects to the running shadow's named pipe and sends a
    /// <see cref="NotifySelfUpdateRequest"/>. Failures are tolerated.
    /// </summary>
    private static void NotifyRunningShadow(ILogger logger)
    {
        try
        {
            var req = new NotifySelfUpdateRequest(VersionHelper.GetFullVersionFromAssembly(typeof(ShadowCopyLauncher).Assembly));
            // Use a short timeout — if the shadow is hung or busy, no need to block the launcher's exit.
            _ = NamedPipeClient.SendRequestAsync<ServiceResponse>(UpdaterConstants.PIPE_NAME, req, timeoutMs: ShadowStartVerifyMs)
                               .GetAwaiter().GetResult();
            logger.LogDebug("Notified running shadow via pipe.");
        }
        catch (Exception ex)
        {
            logger.LogDebug(ex, "Could not notify running shadow (pipe unavailable / busy) — file watcher will handle it.");
        }
    }

    /// <summary>
    /// Best-effort: tells the running shadow to bring its Manager UI to the foreground
    /// via the <c>request-show-manager</c> pipe request.
    /// </summary>
    private static void SendShowManagerRequest(ILogger logger)
    {
        try
        {
            var req = new ShowManagerRequest(VersionHelper.GetFullVersionFromAssembly(typeof(ShadowCopyLauncher).Assembly));
            _ = NamedPipeClient.SendRequestAsync<ServiceResponse>(UpdaterConstants.PIPE_NAME, req, timeoutMs: 5000)
                               .GetAwaiter().GetResult();
            logger.LogDebug("Sent request-show-manager pipe message to running shadow.");
        }
        catch (Exception ex)
        {
            logger.LogWarning(ex, "Could not send request-show-manager pipe (pipe unavailable) — caller will exit silently.");
        }
    }

    /// <summary>
    /// Returns <c>true</c> if at least one process whose main module path exactly matches
    /// <paramref name="shadowExePath"/> is currently running. Best-effort: returns <c>false</c>
    /// on any access failure (so we err on the side of starting a shadow rather than skipping).
    /// </summary>
    private static bool IsShadowRunning(string shadowExePath)
    {
        var processes = FindShadowProcesses(shadowExePath);
        DisposeAll(processes);
        return processes.Length > 0;
    }

    private static Process[] FindShadowProcesses(string shadowExePath)
    {
        try
        {
            var all = Process.GetProcessesByName("Welvidex.Updater.Gui");
            var matches = all
                          .Where(p =>
                          {
                              try
                              {
                                  var path = p.MainModule?.FileName;
                                  return path is not null
                                      && string.Equals(path, shadowExePath, StringComparison.OrdinalIgnoreCase);
                              }
                              catch
                              {
                                  return false; // can't read MainModule (insufficient rights)
                              }
                          })
                          .ToArray();
            foreach (var p in all)
            {
                if (!matches.Contains(p))
                {
                    p.Dispose();
                }
            }
            return matches;
        }
        catch
        {
            return [];
        }
    }

    /// <summary>
    /// Waits (up to <see cref="MaxStabilityWaitMs"/>) until a directory's snapshot
    /// stops changing across two consecutive reads, so pending writes can
    /// settle on disk before <see cref="CopyToShadow"/> copies the install dir.
    /// </summary>
    private static void WaitForDirectoryStability(string directory, ILogger logger)
    {
        var sw = Stopwatch.StartNew();
        var previous = GetDirectorySnapshot(directory);
        while (sw.ElapsedMilliseconds < MaxStabilityWaitMs)
        {
            Thread.Sleep(StabilityCheckDelayMs);
            var current = GetDirectorySnapshot(directory);
            if (string.Equals(previous, current, StringComparison.Ordinal))
            {
                logger.LogDebug("Shadow launcher: install dir stable after {ElapsedMs} ms.", sw.ElapsedMilliseconds);
                return;
            }
            logger.LogDebug("Shadow launcher: install dir still changing — re-checking.");
            previous = current;
        }
        logger.LogWarning("Shadow launcher: install dir did not stabilize after {Timeout} ms — proceeding anyway.", MaxStabilityWaitMs);
    }

    /// <summary>
    /// Best-effort directory fingerprint: all files (recursively) with size and last
    /// write time. Files whose info can't be read are listed with placeholders.
    /// </summary>
    private static string GetDirectorySnapshot(string directory)
    {
        try
        {
            var files = Directory.GetFiles(directory, "*", SearchOption.AllDirectories)
                                 .OrderBy(f => f, StringComparer.OrdinalIgnoreCase)
                                 .Select(f =>
                                 {
                                     try
                                     {
                                         var info = new FileInfo(f);
                                         return string.Format("{0}|{1}|{2}", f, info.Length, info.LastWriteTimeUtc.Ticks);
                                     }
                                     catch
                                     {
                                         return $"{f}|?|?";
                                     }
                                 });
            return string.Join("\n", files);
        }
        catch
        {
            return string.Empty;
        }
    }

    /// <summary>
    /// Copies the install dir into <paramref name="targetDir"/>. Files that cannot be
    /// overwritten are logged at warning level and skipped, except the executables.
    /// </summary>
    private static void CopyToShadow(string sourceDir, string targetDir, ILogger logger)
    {
        // Give the filesystem a brief window to settle: two consecutive snapshots
        // ≥1 s apart must match before copying.
        WaitForDirectoryStability(sourceDir, logger);

        logger.LogInformation("Shadow launcher: starting copy now (post-exit + stability-wait).");

        // Remove the shadow dir up front so stale files from an older version
        // don't survive across launches.
        if (Directory.Exists(targetDir))
        {
            try { Directory.Delete(targetDir, recursive: true); }
            catch (Exception ex)
            {
                // Some shadow file is still locked — fall through to per-file overwrite.
                logger.LogWarning(ex, "Could not remove existing shadow dir — will overwrite file-by-file.");
            }
        }
        Directory.CreateDirectory(targetDir);

        CopyDirectoryContents(sourceDir, targetDir, logger);
    }

    private static void CopyDirectoryContents(string sourceDir, string targetDir, ILogger logger)
    {
        Directory.CreateDirectory(targetDir);

        foreach (var file in Directory.GetFiles(sourceDir))
        {
            var name      = Path.GetFileName(file);
            var destFile  = Path.Combine(targetDir, name);
            try
            {
                File.Copy(file, destFile, overwrite: true);
            }
            catch (Exception ex)
            {
                // .exe specifically — without it the shadow won't start. Hard fail.
                if (name.Equals("Welvidex.Updater.Gui.exe", StringComparison.OrdinalIgnoreCase)
                    || name.Equals("Welvidex.Updater.Service.exe", StringComparison.OrdinalIgnoreCase))
                {
                    throw new Exception($"Cannot update in shadow dir: {name}", ex);
                }
                // For other files, just log and skip.
                logger.LogWarning(ex, "Skipping locked / unwritable file during shadow refresh: {File}", name);
            }
        }

        foreach (var subDir in Directory.GetDirectories(sourceDir))
        {
            var name     = Path.GetFileName(subDir);
            var destSub  = Path.Combine(targetDir, name);
            CopyDirectoryContents(subDir, destSub, logger);
        }
    }

    private static bool StartShadow(string shadowDir, bool showManager, ILogger logger)
    {
        var exePath = Path.Combine(shadowDir, "Welvidex.Updater.Gui.exe");
        if (!File.Exists(exePath))
        {
            logger.LogError("Shadow executable not found at {Path}", exePath);
            return false;
        }

        var arguments = showManager ? $"{ShadowFlag} {ShowManagerFlag}" : ShadowFlag;
        logger.LogInformation("Starting shadow copy: {Exe} {Args}", exePath, arguments);
        var psi = new ProcessStartInfo
        {
            FileName         = exePath,
            Arguments        = arguments,
            UseShellExecute  = false,
            CreateNoWindow   = true,
            WorkingDirectory = shadowDir,
        };
        // Shadow doesn't need a console window either.

        Process? shadowProc;
        try
        {
            shadowProc = Process.Start(psi);
        }
        catch (Exception ex)
        {
            logger.LogError(ex, "Process.Start failed for shadow process.");
            return false;
        }

        if (shadowProc is null)
        {
            logger.LogError("Process.Start returned null for shadow process — UseShellExecute=false should always yield a Process. Caller will exit silently.");
            return false;
        }

        // Verify the shadow stayed alive.
        using (shadowProc)
        {
            logger.LogInformation("Started shadow pid={Pid}", shadowProc.Id);
            if (shadowProc.WaitForExit(ShadowStartVerifyMs))
            {
                logger.LogError(
                    "Shadow on specified path exited with code {ExitCode} right after start (probably because an installed instance is already running). Caller will exit silently.",
                    shadowProc.ExitCode);
                return false;
            }
        }

        return true;
    }

    private static void DisposeAll(Process[] processes)
    {
        foreach (var p in processes)
        {
            p.Dispose();
        }
    }
}
