using System;
using System.Collections.Generic;
using Welvidex.Updater.Cli.CommandLine;
using Welvidex.Updater.ClientApi;

namespace Welvidex.Updater.Cli.Commands;

/// <summary>
/// Removes a product's registration from the updater service (WelvidexUpdaterApi.Unregister).
/// </summary>
internal sealed class UnregisterCommand : ICommand
{
    private readonly WelvidexUpdaterApi _api;

    public UnregisterCommand(WelvidexUpdaterApi api)
    {
        _api = api;
    }

    public string Name => "unregister";

    public string Description => "Remove a product's registration from the updater service.";

    public IReadOnlyList<CommandOption> Options { get; } = new[]
    {
        new CommandOption("name", "product name", isRequired: true),
        new CommandOption("version", "registered version, major.minor.revision", isRequired: true),
        new CommandOption("force", "remove it even while the product is still installed", isFlag: true),
    };

    public ExitCode Execute(ParsedArguments args)
    {
        if (!args.TryGetVersion("version", 3, out var version))
        {
            Console.Error.WriteLine($"Invalid version '{args.GetValue("version")}': expected major.minor.revision.");
            return ExitCode.InvalidArguments;
        }

        var name = args.GetValue("name");
        if (!_api.Unregister(name, new PartialVersion(version[0], version[1], version[2]), args.HasFlag("force")))
        {
            Console.Error.WriteLine($"Unregistering '{name}' failed (the updater service refused or could not be reached).");
            return ExitCode.OperationFailed;
        }

        Console.WriteLine($"Unregistered '{name}' {args.GetValue("version")} from the updater service.");
        return ExitCode.Success;
    }
}
