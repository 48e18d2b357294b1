/*
 * Supplies the two MsiBasedInstaller hooks with its own command switch and installer name from
 * EmbeddedStringDecoder. It inherits every strategy, exit-code rule and result message.
 */
using Welvidex.Updater.Service.Interfaces;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Services.Installation;

internal class MspInstaller :
    MsiBasedInstaller
{
    /// <summary>
    /// Forwards all arguments to the base unchanged, and starting from Silent unless told
    /// otherwise.
    /// </summary>
    public MspInstaller(string filePath,
                        ILogger logger,
                        IProcessStarter processStarter,
                        ITranslator translator,
                        MsiInstallationStrategy startingStrategy = MsiInstallationStrategy.Silent) :
        base(filePath,
             logger,
             processStarter,
             translator,
             startingStrategy)
    {
    }

    /// <summary>
    /// Every strategy command for this installer begins with this string.
    /// </summary>
    protected override string GetCommandSwitch() => EmbeddedStringDecoder.DecodeString("", 63609);

    protected override string GetInstallerTypeName() => EmbeddedStringDecoder.DecodeString("", 61033);
}
