/*
 * Command contract: name, description, accepted options, and Execute mapping parsed arguments to
 * an ExitCode.
 */
using System.Collections.Generic;
using Welvidex.Updater.Cli.CommandLine;

namespace Welvidex.Updater.Cli.Commands;

internal interface ICommand
{
    string Name { get; }
    string Description { get; }
    IReadOnlyList<CommandOption> Options { get; }

    ExitCode Execute(ParsedArguments args);
}
