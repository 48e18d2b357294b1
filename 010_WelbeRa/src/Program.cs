global using static WelbeRa.Program;
using System.Diagnostics;
using System.Text.Json;

namespace WelbeRa;

public static class Program
{
    /// <summary>This program's file: started again in subprocess mode, and written to the user's startup.</summary>
    public static string AssemblyPath => Environment.ProcessPath;

    public static async Task Main(string[] args)
    {
        if (args.Contains(Constants.ArgumentIsSubprocess, StringComparer.OrdinalIgnoreCase))
        {
            Console.WriteLine(NamedUserServiceInfo());
            return;
        }
        if (args.Contains(Constants.ArgumentRemoveFromStartup, StringComparer.OrdinalIgnoreCase))
        {
            StartupHandler.RemoveFromStartup();
            return;
        }

        StartupHandler.AddToStartup();
        await new Watcher().ExecuteAsync();
    }

    /// <summary>
    /// Subprocess mode: "odbcUri;namedUserUri;pid", the named-user service's URIs from WelbeRa.json beside this
    /// program, read afresh at each Init, and the id of its running process (empty when it doesn't run).
    /// </summary>
    private static string NamedUserServiceInfo()
    {
        using var settings = JsonDocument.Parse(File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "WelbeRa.json")));
        string odbcUri = settings.RootElement.GetProperty("OdbcNamedUserUri").GetString();
        string namedUserUri = settings.RootElement.GetProperty("NamedUserUri").GetString();
        Process service = Process.GetProcessesByName("NamedUserUri").FirstOrDefault();
        return $"{odbcUri};{namedUserUri};{service?.Id}";
    }
}
