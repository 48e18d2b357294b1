using System;
using System.Linq;
using Welvidex.Updater.Cli.CommandLine;
using Welvidex.Updater.Cli.Commands;
using Welvidex.Updater.ClientApi;

namespace Welvidex.Updater.Cli;

/// <summary>
/// Command-line front end of the client API: "register" and "unregister" a product with the updater service.
/// </summary>
internal static class Program
{
    private static int Main(string[] args)
    {
        return (int)Run(args, new WelvidexUpdaterApi());
    }

    internal static ExitCode Run(string[] args, WelvidexUpdaterApi api)
    {
        ICommand[] commands = { new RegisterCommand(api), new UnregisterCommand(api) };
        if (args.Length == 0 || args[0] is "help" or "--help" or "-h")
        {
            PrintUsage(commands);
            return args.Length == 0 ? ExitCode.InvalidArguments : ExitCode.Success;
        }

        var command = commands.FirstOrDefault(c => string.Equals(c.Name, args[0], StringComparison.OrdinalIgnoreCase));
        if (command == null)
        {
            Console.Error.WriteLine($"Unknown command '{args[0]}'.");
            PrintUsage(commands);
            return ExitCode.UnknownCommand;
        }

        ParsedArguments parsed;
        try
        {
            parsed = ParsedArguments.Parse(args.Skip(1).ToArray(), command.Options);
        }
        catch (ArgumentException ex)
        {
            Console.Error.WriteLine(ex.Message);
            PrintUsage(new[] { command });
            return ExitCode.InvalidArguments;
        }

        return command.Execute(parsed);
    }

    private static void PrintUsage(ICommand[] commands)
    {
        Console.WriteLine("Usage: Welvidex.Updater.Cli <command> [options]   (help: this text)");
        foreach (var command in commands)
        {
            Console.WriteLine();
            Console.WriteLine($"  {command.Name}: {command.Description}");
            foreach (var option in command.Options)
            {
                var value = option.IsFlag ? string.Empty : " <value>";
                var required = option.IsRequired ? " (required)" : string.Empty;
                Console.WriteLine($"    --{option.Name}{value}  {option.Description}{required}");
            }
        }

        Console.WriteLine();
        Console.WriteLine("Exit codes: 0 success, 1 invalid arguments, 2 operation failed, 3 unknown command.");
    }
}
