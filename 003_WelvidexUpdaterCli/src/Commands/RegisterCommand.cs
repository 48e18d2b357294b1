using System;
using System.Collections.Generic;
using Welvidex.Updater.Cli.CommandLine;
using Welvidex.Updater.ClientApi;

namespace Welvidex.Updater.Cli.Commands;

/// <summary>
/// Registers a product with the updater service (WelvidexUpdaterApi.Register).
/// </summary>
internal sealed class RegisterCommand : ICommand
{
    private readonly WelvidexUpdaterApi _api;

    public RegisterCommand(WelvidexUpdaterApi api)
    {
        _api = api;
    }

    public string Name => "register";

    public string Description => "Register a product with the updater service.";

    public IReadOnlyList<CommandOption> Options { get; } = new[]
    {
        new CommandOption("name", "product name", isRequired: true),
        new CommandOption("display-name", "name shown to the user (default: the product name)"),
        new CommandOption("version", "installed version, major.minor.revision.build", isRequired: true),
        new CommandOption("anchor", "an installed file of the product", isRequired: true),
        new CommandOption("strategy", "Major (default), MajorMinor, MajorMinorPatch or Latest"),
        new CommandOption("component", "the product is a component of another product", isFlag: true),
        new CommandOption("force", "replace an existing registration", isFlag: true),
    };

    public ExitCode Execute(ParsedArguments args)
    {
        if (!args.TryGetVersion("version", 4, out var version))
        {
            Console.Error.WriteLine($"Invalid version '{args.GetValue("version")}': expected major.minor.revision.build.");
            return ExitCode.InvalidArguments;
        }

        var strategy = UpdateStrategy.Major;
        var strategyText = args.GetValue("strategy");
        if (strategyText != null && !(Enum.TryParse(strategyText, true, out strategy) && Enum.IsDefined(strategy)))
        {
            Console.Error.WriteLine($"Invalid strategy '{strategyText}': expected {string.Join(", ", Enum.GetNames<UpdateStrategy>())}.");
            return ExitCode.InvalidArguments;
        }

        var name = args.GetValue("name");
        var registered = _api.Register(
            name,
            args.GetValue("display-name"),
            new FullVersion(version[0], version[1], version[2], version[3]),
            args.GetValue("anchor"),
            args.HasFlag("component"),
            strategy,
            args.HasFlag("force"));
        if (!registered)
        {
            Console.Error.WriteLine($"Registering '{name}' failed (anchor file missing, or the updater service refused or could not be reached).");
            return ExitCode.OperationFailed;
        }

        Console.WriteLine($"Registered '{name}' {args.GetValue("version")} with the updater service.");
        return ExitCode.Success;
    }
}
