namespace Welvidex.Updater.ClientApi
{
    /// <summary>
    /// File system access used to locate the service executable.
    /// </summary>
    internal interface IFileSystem
    {
        string GetDirectoryName(string path);

        string GetParentDirectory(string path);

        string CombinePath(string path1, string path2);

        bool FileExists(string path);

        bool DirectoryExists(string path);
    }
}
