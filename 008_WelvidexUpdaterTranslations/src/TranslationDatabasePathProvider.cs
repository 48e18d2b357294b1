/*
 * Resolves the two translation database files as paths directly under AppContext.BaseDirectory,
 * for the factories' SQLite connection strings.
 */
namespace Welvidex.Updater.Translations;

public static class TranslationDatabasePathProvider
{
    public const string CoreDatabaseFileName = "Welvidex.Updater.Translations.Core.adb";
    public const string WebDatabaseFileName = "Welvidex.Updater.Translations.Web.adb";

    public static string GetCoreDatabasePath()
    {
        return GetDatabasePath(CoreDatabaseFileName);
    }

    public static string GetWebDatabasePath()
    {
        return GetDatabasePath(WebDatabaseFileName);
    }

    private static string GetDatabasePath(string databaseFileName)
    {
        // Only combines the parts; it does not check that the file exists.
        string path = Path.Combine(AppContext.BaseDirectory, databaseFileName);
        ArgumentException.ThrowIfNullOrEmpty(path);

        return path;
    }
}
