/*
 * Three installation strategy values: Quiet, Passive and Interactive.
 */
namespace Welvidex.Updater.Service.Services.Installation;

enum ExeInstallationStrategy
{
    Quiet,
    Passive,
    Interactive
}
