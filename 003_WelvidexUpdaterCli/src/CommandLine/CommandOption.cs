namespace Welvidex.Updater.Cli.CommandLine;

/// <summary>
/// One "--name [value]" option a command accepts.
/// </summary>
internal sealed class CommandOption
{
    public CommandOption(string name, string description, bool isRequired = false, bool isFlag = false)
    {
        Name = name;
        Description = description;
        IsRequired = isRequired;
        IsFlag = isFlag;
    }

    /// <summary>Name without the leading "--".</summary>
    public string Name { get; }

    public string Description { get; }

    public bool IsRequired { get; }

    /// <summary>A flag takes no value: present means true.</summary>
    public bool IsFlag { get; }
}
