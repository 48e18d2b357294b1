namespace Welvidex.Updater.ClientApi
{
    /// <summary>
    /// Production implementation of IFileSystem using System.IO.
    /// </summary>
    internal class FileSystemWrapper : IFileSystem
    {
        /// <summary>
        /// Gets the directory name from a file path.
        /// </summary>
        public string GetDirectoryName(string path)
        {
            return System.IO.Path.GetDirectoryName(path);
        }

        /// <summary>
        /// Gets the parent directory of a given directory path.
        /// </summary>
        public string GetParentDirectory(string path)
        {
            var directoryInfo = new System.IO.DirectoryInfo(path);
            return directoryInfo.Parent?.FullName;
        }

        /// <summary>
        /// Combines two path segments.
        /// </summary>
        public string CombinePath(string path1, string path2)
        {
            return System.IO.Path.Combine(path1, path2);
        }

        /// <summary>
        /// Checks if a file exists at the specified path.
        /// </summary>
        public bool FileExists(string path)
        {
            return System.IO.File.Exists(path);
        }

        /// <summary>
        /// Checks if a directory exists at the specified path.
        /// </summary>
        public bool DirectoryExists(string path)
        {
            return System.IO.Directory.Exists(path);
        }
    }
}
