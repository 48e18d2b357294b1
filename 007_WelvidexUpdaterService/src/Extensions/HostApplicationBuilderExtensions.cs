/*
 * Replaces the host's default logging providers with the updater's own: AddUpdaterLogging passes
 * the builder's logging to AddUpdaterProviders, which sends every level to a DebugLogger trace
 * listener and adds console output only under a debugger.
 */
using System.Diagnostics;
using Welvidex.Updater.Core.Logging;
using Microsoft.Extensions.Hosting;
using Microsoft.Extensions.Logging;

namespace Welvidex.Updater.Service.Extensions;

internal static class HostApplicationBuilderExtensions
{
    /// <summary>
    /// Registers the updater logging providers with the application builder.
    /// </summary>
    public static IHostApplicationBuilder AddUpdaterLogging(this IHostApplicationBuilder builder)
    {
        builder.Logging.AddUpdaterProviders();
        return builder;
    }

    internal static ILoggingBuilder AddUpdaterProviders(this ILoggingBuilder logging)
    {
        // Clearing first keeps the default providers from also receiving every entry.
        logging.ClearProviders();
        logging.AddTraceSource(new SourceSwitch(DebugLogger.TraceSourceName, "All"), new DebugLogger());

        if (Debugger.IsAttached)
        {
            logging.AddConsole();
        }

        return logging;
    }
}
