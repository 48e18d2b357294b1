/*
 * Runs an executable installer, trying launch modes from a configured starting mode upward until
 * one exits with code zero. After checking that the file exists, InstallAsync maps each mode to
 * command-line switches, starts the file through the injected process starter and waits for its
 * exit code. A missing or nonzero exit code records a failed result and moves on to the next mode,
 * and the last such failure is what gets returned. User-facing messages come from the translator
 * with built-in English defaults, while the logger records each attempt. Any exception, including
 * cancellation, becomes a failed result instead of being thrown.
 */
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Service.Interfaces;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;
using System.Diagnostics;

namespace Welvidex.Updater.Service.Services.Installation
{
    /// <summary>
    /// Installs updates from executable installers (.exe files).
    /// </summary>
    internal class ExeInstaller : IUpdateInstaller
    {
        private readonly string _filePath;
        private readonly ILogger _logger;
        private readonly IProcessStarter _processStarter;
        /// <summary>
        /// The first mode tried; modes with higher enum values follow it in order.
        /// </summary>
        private readonly ExeInstallationStrategy _startingStrategy;

        /// <summary>
        /// Translator for installation loaded messages
        /// </summary>
        public ITranslator StringTranslatorCs { get; }

        /// <summary>
        /// Initializes the EXE installer
        /// </summary>
        /// <param name="filePath">Path to the EXE installer</param>
        /// <param name="logger">Logger for operation tracking</param>
        /// <param name="processStarter">Process starter for launching the installer</param>
        /// <param name="translator">Translator for installation loaded messages</param>
        /// <param name="startingStrategy">Strategy for launching the installation.
        /// <remarks>If everything fails, it will automatically try starting installer in Interactive mode.</remarks></param>
        public ExeInstaller(
            string filePath,
            ILogger logger,
            IProcessStarter processStarter,
            ITranslator translator,
            ExeInstallationStrategy startingStrategy = ExeInstallationStrategy.Quiet)
        {
            _filePath = filePath;
            _logger = logger;
            _processStarter = processStarter;
            _startingStrategy = startingStrategy;
            StringTranslatorCs = translator;
        }

        public async Task<UpdateResult> InstallAsync(CancellationToken cancellationToken = default)
        {
            try
            {
                // Checked once before any attempt, so a missing file fails at once without
                // launching anything.
                if (!File.Exists(_filePath))
                {
                    var msg = string.Empty;
                    StringTranslatorCs.Translate("Service.Installation.ExeInstaller.InstallerFileNotFound", "Installer file not found: {0}", 100, out msg);
                    _logger.LogError("Installer file not found: {FilePath}", _filePath);
                    return new UpdateResult
                    {
                        Success = false,
                        Message = msg,
                        Status = UpdateStatus.Failed
                    };
                }

                // Switch sets for each mode; the interactive entry passes no arguments, so the
                // installer shows its own UI. The dictionary's count also bounds the loop below.
                var strategies = new Dictionary<ExeInstallationStrategy, (string Arguments, string Description)>
                {
                    [ExeInstallationStrategy.Quiet] = ("/quiet /norestart", "Quiet: No UI, with no restart after installation"),
                    [ExeInstallationStrategy.Passive] = ("/passive /norestart", "Passive: Simple progress with automatic accept"),
                    [ExeInstallationStrategy.Interactive] = ("", "Interactive: Allows choice at startup of installation with UI")
                };

                UpdateResult? result = null;

                // Advances the enum value by one each pass while its integer stays below the
                // dictionary count, so attempts follow the enum's numeric order. If the starting
                // value's integer is already at or above the count, no attempt is made.
                for (var strategy = _startingStrategy; (int)strategy < strategies.Count; strategy++)
                {
                    var (arguments, description) = strategies[strategy];

                    _logger.LogInformation("Attempting EXE installation using strategy {Strategy}: {Description} (File: {FilePath})",
                        strategy, description, _filePath);

                    // The working directory comes from InstallerPathValidator. It gives the
                    // current directory when that directory exists, resolving a relative one under
                    // the system directory, and otherwise gives the system directory.
                    var startInfo = new ProcessStartInfo
                    {
                        FileName = _filePath,
                        Arguments = arguments,
                        UseShellExecute = true,
                        WorkingDirectory = InstallerPathValidator.GetSafeWorkingDirectory()
                    };

                    // Awaited, so each mode runs only after the previous installer process has
                    // finished.
                    var exitCode = await _processStarter.StartAndWaitAsync(startInfo, cancellationToken);

                    // A null exit code means the process never ran; the failure is stored and the
                    // next mode is tried.
                    if (exitCode == null)
                    {
                        var msg = string.Empty;
                        StringTranslatorCs.Translate("Service.Installation.ExeInstaller.InstallerProcessCouldNotBeStarted", "The installation process could not be started", 100, out msg);

                        result = new UpdateResult
                        {
                            Success = false,
                            Message = msg,
                            Status = UpdateStatus.Failed
                        };
                        continue;
                    }

                    // Only zero counts as success; it returns at once and skips any remaining
                    // modes.
                    if (exitCode == 0)
                    {
                        var msg = string.Empty;
                        StringTranslatorCs.Translate("Service.Installation.ExeInstaller.InstallationSuccessful", "Installation completed successfully", 100, out msg);

                        return new UpdateResult
                        {
                            Success = true,
                            Message = msg,
                            Status = UpdateStatus.Installed
                        };
                    }

                    _logger.LogWarning("Installation process exited with code {ExitCode} for strategy {Strategy}",
                        exitCode, description);

                    var reason = string.Empty;
                    StringTranslatorCs.Translate("Service.Installation.ExeInstaller.InstallerExitCodeError", "Installer reported error code {0} with method {1}", 100, out reason);

                    // Overwritten on each failed pass, so after the loop it holds the failure from
                    // the last mode tried. For example, starting at Quiet: if Quiet exits with 2,
                    // Passive cannot start and Interactive exits with 5, the message is formatted
                    // with 5 and the Interactive description.
                    result = new UpdateResult
                    {
                        Success = false,
                        Message = string.Format(reason, exitCode, description),
                        Status = UpdateStatus.Failed
                    };
                }

                var finalMessage = string.Empty;
                StringTranslatorCs.Translate("Service.Installation.ExeInstaller.InstallationFailedAllMethods", "Installation failed with all available methods", 100, out finalMessage);

                // The fallback message is used only when the loop made no attempt, since every
                // pass that runs sets result.
                return result ?? new UpdateResult
                {
                    Success = false,
                    Message = finalMessage,
                    Status = UpdateStatus.Failed
                };
            }
            catch (Exception ex)
            {
                // Also catches the OperationCanceledException raised through the token, so
                // cancellation ends as a Failed result.
                _logger.LogError(ex, "Error executing installation from {FilePath}", _filePath);
                var msg = string.Empty;
                StringTranslatorCs.Translate("Service.Installation.ExeInstaller.ErrorInstallingUpdate", "Error installing the update", 100, out msg);
                // The message is the translated text followed directly by the exception message;
                // the exception itself is kept in ErrorException.
                return new UpdateResult
                {
                    Success = false,
                    Message = $"{msg}{ex.Message}",
                    Status = UpdateStatus.Failed,
                    ErrorException = ex
                };
            }
        }
    }
}
