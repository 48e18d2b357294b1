/*
 * Runs a Windows Installer package through cmd.exe, trying a chain of UI strategies from a
 * configured starting point until one attempt gives a final exit code, then maps that outcome to
 * an UpdateResult. Subclasses supply only a command switch and a display name. InstallAsync puts
 * the switch in front of each strategy's suffix and uses the name in logs and result messages.
 * Retryable or missing exit codes move on to the next strategy, and a fatal-error code jumps to a
 * strategy with more UI. Any exception becomes a failed result instead of propagating.
 */
using System.Diagnostics;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Interfaces;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services.Installation;

internal abstract class MsiBasedInstaller : IUpdateInstaller
{
    private readonly string _filePath;
    private readonly ILogger _logger;
    private readonly IProcessStarter _processStarter;
    /// <summary>
    /// The first strategy tried. Attempts only ever move forward from it, so strategies ordered
    /// before it are never tried.
    /// </summary>
    private readonly MsiInstallationStrategy _startingStrategy;

    protected MsiBasedInstaller(
        string filePath,
        ILogger logger,
        IProcessStarter processStarter,
        ITranslator translator,
        MsiInstallationStrategy startingStrategy = MsiInstallationStrategy.Silent)
    {
        _filePath = filePath;
        _logger = logger;
        _processStarter = processStarter;
        _startingStrategy = startingStrategy;

        // Used for the status reports whose filled-in text becomes the failure message.
        StringTranslatorCs = translator;
    }

    public async Task<UpdateResult> InstallAsync(CancellationToken cancellationToken = default)
    {
        try
        {
            // A missing package returns Failed before any process is started.
            if (!File.Exists(_filePath))
            {
                var message = string.Empty;
                // SendStatusReport fills message through the ref parameter. That text, not the
                // logged path, is what the caller receives.
                StringTranslatorCs.SendStatusReport(EmbeddedStringDecoder.DecodeString("", 62134), EmbeddedStringDecoder.DecodeString("", 58462), 100, ref message);

                _logger.LogError("Msi file does not exist: {Path}", _filePath);
                return new UpdateResult
                {
                    Success = false,
                    Message = message,
                    Status = UpdateStatus.Failed
                };
            }

            var switches = GetCommandSwitch();
            var installerTypeName = GetInstallerTypeName();

            // Each command is the subclass switch followed directly by a strategy-specific suffix.
            // The name appears only in logs and messages. ShowsUi decides whether a fatal error
            // may retry in Passive mode, and Silent is the only entry where it is false.
            var strategies = new Dictionary<MsiInstallationStrategy, (string Command, string Name, bool ShowsUi)>
            {
                { MsiInstallationStrategy.Silent, (switches + EmbeddedStringDecoder.DecodeString("", 62915), EmbeddedStringDecoder.DecodeString("", 59641), false) },
                
                { MsiInstallationStrategy.Passive, (switches + EmbeddedStringDecoder.DecodeString("", 59449), EmbeddedStringDecoder.DecodeString("", 62432), true) },
                
                { MsiInstallationStrategy.ReducedUI, (switches + EmbeddedStringDecoder.DecodeString("", 59951), EmbeddedStringDecoder.DecodeString("", 63490), true) },
                
                { MsiInstallationStrategy.BasicUI, (switches + EmbeddedStringDecoder.DecodeString("", 57656), EmbeddedStringDecoder.DecodeString("", 60208), true) },
                
                { MsiInstallationStrategy.Interactive, (switches + EmbeddedStringDecoder.DecodeString("", 58722), EmbeddedStringDecoder.DecodeString("", 58187), true) }
            };

            UpdateResult? lastResult = null;
            var currentStrategy = _startingStrategy;

            // The enum's integer value is compared with the table size, so every value below Count
            // is expected to be a key. The loop ends once currentStrategy steps past the last
            // entry.
            while ((int)currentStrategy < strategies.Count)
            {
                var (command, strategyName, showsUi) = strategies[currentStrategy];
                _logger.LogInformation("Attempting {InstallerType} Installation using {Strategy} for {File}",
                    installerTypeName, strategyName, _filePath);

                // cmd.exe runs the command with any {0} in it replaced by the package path. The
                // working directory is the system directory, so relative paths resolve there
                // rather than in the service's directory.
                var startInfo = new ProcessStartInfo
                {
                    FileName = "cmd.exe",
                    Arguments = string.Format(command, _filePath),
                    UseShellExecute = true,
                    WorkingDirectory = Environment.SystemDirectory
                };

                // The caller's token is passed on to the process starter. A null exit code counts
                // as a failed attempt, not a final answer.
                var exitCode = await _processStarter.StartAndWaitAsync(startInfo, cancellationToken);

                // With no exit code, a failure is recorded using the translated text formatted
                // with the installer name, and the next strategy in table order is tried.
                if (exitCode == null)
                {
                    var message = string.Empty;
                    StringTranslatorCs.SendStatusReport(EmbeddedStringDecoder.DecodeString("", 59566), EmbeddedStringDecoder.DecodeString("", 59819), 100, ref message);

                    lastResult = new UpdateResult
                    {
                        Success = false,
                        Message = string.Format(message, installerTypeName),
                        Status = UpdateStatus.Failed
                    };

                    currentStrategy++;
                    continue;
                }

                // Success, reboot-required and user-cancel end the loop at once. Codes not handled
                // here fall through to the retry check below.
                switch (exitCode)
                {
                    case (int)MsiExitCode.Success:
                        return new UpdateResult
                        {
                            Success = true,
                            Message = installerTypeName + EmbeddedStringDecoder.DecodeString("", 59648),
                            Status = UpdateStatus.Installed
                        };

                    case (int)MsiExitCode.SuccessRebootRequired:
                        return new UpdateResult
                        {
                            Success = true,
                            Message = installerTypeName + EmbeddedStringDecoder.DecodeString("", 62170),
                            Status = UpdateStatus.Installed
                        };

                    case (int)MsiExitCode.UserCancelled: // ERROR_INSTALL_USEREXIT
                        _logger.LogInformation("{InstallerType} installation cancelled by user", installerTypeName);
                        return new UpdateResult
                        {
                            Success = false,
                            Message = installerTypeName + EmbeddedStringDecoder.DecodeString("", 62210),
                            Status = UpdateStatus.Cancelled
                        };

                    // If the current strategy shows no UI and Passive orders after it, the install
                    // retries in Passive. Otherwise a strategy before Interactive jumps straight
                    // to Interactive, skipping those between. These jumps record no lastResult. If
                    // the enum follows table order, a run from Silent that keeps getting 1603 goes
                    // Silent to Passive to Interactive, and the third 1603 returns Failed with the
                    // code in the message.
                    case (int)MsiExitCode.FatalError: // ERROR_INSTALL_FAILURE (Fatal Error During Installation)
                        _logger.LogWarning("{InstallerType} Fatal Error (1603)", installerTypeName);

                        if (!showsUi)
                        {
                            var nextPassiveStrategy = MsiInstallationStrategy.Passive;
                            
                            if (nextPassiveStrategy > currentStrategy)
                            {
                                _logger.LogInformation("Retrying Installation with Passive mode");
                                currentStrategy = nextPassiveStrategy;
                                continue;
                            }
                        }

                        if (currentStrategy < MsiInstallationStrategy.Interactive)
                        {
                            currentStrategy = MsiInstallationStrategy.Interactive;
                            continue;
                        }

                        return new UpdateResult
                        {
                            Success = false,
                            Message = $"{installerTypeName}{EmbeddedStringDecoder.DecodeString("", 63227)}{exitCode}{EmbeddedStringDecoder.DecodeString("", 57380)}",
                            Status = UpdateStatus.Failed
                        };
                }

                // The three retryable codes count as transient: the failure is recorded and the
                // next strategy in order is tried.
                if (IsRetryableExitCode(exitCode.Value))
                {
                    _logger.LogWarning("{InstallerType} installation using {Strategy} failed with {ExitCode}",
                        installerTypeName, strategyName, exitCode);

                    lastResult = new UpdateResult
                    {
                        Success = false,
                        Message = $"{installerTypeName}{EmbeddedStringDecoder.DecodeString("", 63450)}{strategyName}{EmbeddedStringDecoder.DecodeString("", 58080)}{exitCode}",
                        Status = UpdateStatus.Failed
                    };

                    currentStrategy++;
                    continue;
                }

                // Any other unhandled code ends all attempts with a Failed result quoting the
                // code.
                return new UpdateResult
                {
                    Success = false,
                    Message = $"{installerTypeName}{EmbeddedStringDecoder.DecodeString("", 62917)}{exitCode}",
                    Status = UpdateStatus.Failed
                };
            }

            // Reached only after stepping past the last strategy. lastResult holds the most recent
            // recorded failure. It is null when none was recorded, for instance when the starting
            // strategy already lies beyond the table.
            return lastResult ?? new UpdateResult
            {
                Success = false,
                Message = installerTypeName + EmbeddedStringDecoder.DecodeString("", 61689),
                Status = UpdateStatus.Failed
            };
        }
        catch (Exception ex)
        {
            // Catches any exception from the try, such as a missing strategy key or a cancellation
            // exception if the process starter throws one. The exception is kept in ErrorException
            // and its message is appended to the result text.
            _logger.LogError(ex, "Failed to install {InstallerType} from {File}", GetInstallerTypeName(), _filePath);
            return new UpdateResult
            {
                Success = false,
                Message = GetInstallerTypeName() + EmbeddedStringDecoder.DecodeString("", 63161) + ex.Message,
                Status = UpdateStatus.Failed,
                ErrorException = ex
            };
        }
    }

    /// <summary>
    /// Only these three codes lead to another strategy. Any other code that the switch does not
    /// handle is final.
    /// </summary>
    private bool IsRetryableExitCode(int exitCode) =>
        exitCode is 
            (int)MsiExitCode.AnotherInstallInProgress or // ERROR_INSTALL_ALREADY_RUNNING
            (int)MsiExitCode.PackageCouldNotBeOpened or 
            (int)MsiExitCode.PackageInvalid;

    /// <summary>
    /// The prefix for every strategy's command. Each strategy suffix is concatenated to it with no
    /// separator added.
    /// </summary>
    protected abstract string GetCommandSwitch();

    /// <summary>
    /// Called again from the catch block, so an exception thrown here would escape InstallAsync.
    /// </summary>
    protected abstract string GetInstallerTypeName();

    /// <summary>
    /// The same translator instance passed to the constructor, exposed publicly.
    /// </summary>
    public ITranslator StringTranslatorCs { get; }
}
