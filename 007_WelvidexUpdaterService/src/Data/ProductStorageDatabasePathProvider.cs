/*
 * Resolves the updater's database file under the current user's local application data folder,
 * creating the Welvidex\Updater directory on each call if it is missing.
 */
namespace Welvidex.Updater.Service.Data;

internal static class ProductStorageDatabasePathProvider
{
    private const string DatabaseFileName = "welvidex-updater.adb";

    public static string GetDatabasePath()
    {
        string commonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        string welvidexCommonPath = Path.Combine(commonAppDataPath, "Welvidex", "Updater");
        Directory.CreateDirectory(welvidexCommonPath);
        return Path.Combine(welvidexCommonPath, DatabaseFileName);
    }
}
