using Microsoft.Extensions.Logging;


namespace Welvidex.Updater.Service.Services;

/// <summary>
/// Implémentation no-op du gestionnaire d'auto-démarrage, utilisée sur les plateformes non supportées.
/// </summary>
/// <remarks>
/// Constructeur principal. Le <see cref="ILogger{NoOpAutoStartManager}"/> est injecté.
/// </remarks>
/// <param name="logger">Logger typé pour cette classe.</param>
internal partial class NoOpAutoStartManager(ILogger<NoOpAutoStartManager> logger) : IAutoStartManager
{
    /// <inheritdoc/>
    public void EnsureAutoStart()
    {
        LogAutoStartNOTSupportedOnThisPlatform();
    }

    /// <inheritdoc/>
    public void RemoveAutoStart()
    {
        LogAutoStartRemovalNOTSupportedOnThisPlatformSkipped();
    }

    /// <inheritdoc/>
    public bool IsRunningFromInstallationPath(string executablePath)
    {
        LogCannotVerifyExecutablePathOnThisPlatformNOTSupported();
        return false;
    }
}

internal partial class NoOpAutoStartManager
{
    [LoggerMessage(Level = LogLevel.Information, Message = "Gestion de l'auto-démarrage non supportée sur cette plateforme")]
    partial void LogAutoStartNOTSupportedOnThisPlatform();

    [LoggerMessage(Level = LogLevel.Information, Message = "Suppression de l'auto-démarrage non supportée sur cette plateforme")]
    partial void LogAutoStartRemovalNOTSupportedOnThisPlatformSkipped();

    [LoggerMessage(Level = LogLevel.Information, Message = "Vérification du chemin d'exécution non supportée sur cette plateforme")]
    partial void LogCannotVerifyExecutablePathOnThisPlatformNOTSupported();
}
