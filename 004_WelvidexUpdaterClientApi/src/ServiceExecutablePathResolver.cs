/*
 * Finds the updater service executable by probing a fixed sequence of locations, returning the
 * first match or an empty string. Starting from the directory of the given assembly path, it
 * checks that directory, then its parent, then a "welvidex.updater" folder under the parent, the
 * grandparent and the great-grandparent, and lastly a path stored in the 64-bit HKLM registry view
 * on Windows. All path handling and existence checks go through the injected IFileSystem, so the
 * search can run against a substitute. A match in the assembly's own directory ends the search
 * with an empty string rather than a path.
 */
using Microsoft.Win32;
using System;
using System.Runtime.InteropServices;

namespace Welvidex.Updater.ClientApi
{
    /// <summary>
    /// Resolves the path to the Welvidex.Updater.Service executable.
    /// </summary>
    class ServiceExecutablePathResolver
    {
        /// <summary>
        /// Set once by the constructor; every path operation and existence probe in this class goes
        /// through it.
        /// </summary>
        private readonly IFileSystem _fileSystem;

        /// <summary>
        /// The public constructor binds the resolver to the real System.IO-backed file system.
        /// </summary>
        public ServiceExecutablePathResolver() : this(new FileSystemWrapper())
        {
        }

        /// <summary>
        /// This internal overload lets a substitute IFileSystem be supplied in place of the real
        /// one.
        /// </summary>
        internal ServiceExecutablePathResolver(IFileSystem fileSystem)
        {
            _fileSystem = fileSystem;
        }

        /// <summary>
        /// Gets the service executable path using multiple strategies.
        /// </summary>
        /// <param name="assemblyLocation">The current assembly location.</param>
        /// <returns>The service executable path, or an empty string if not found or if it lies in the current directory.</returns>
        public string GetServiceExecutablePath(string assemblyLocation)
        {
            if (string.IsNullOrEmpty(assemblyLocation))
            {
                Logger.Log("Assembly location is null or empty");
                return string.Empty;
            }

            string currentDirectory = _fileSystem.GetDirectoryName(assemblyLocation);
            // Path.GetDirectoryName yields null for a root such as "C:\", so the search cannot
            // start from it.
            if (string.IsNullOrEmpty(currentDirectory))
            {
                Logger.Log($"Could not determine directory name from assembly location: {assemblyLocation}");
                return string.Empty;
            }

            string servicePath;
            // A match here stops the search and yields an empty string, the same value as the
            // not-found case, so the return value alone does not distinguish the two.
            if (TryFindInDirectory(currentDirectory, out servicePath))
            {
                Logger.Log($"Service executable found in current directory: {servicePath}");
                return string.Empty;
            }

            // A null parent, as for a drive root, skips every upward probe and falls through to
            // the registry lookup.
            string parentDirectory = _fileSystem.GetParentDirectory(currentDirectory);
            if (string.IsNullOrEmpty(parentDirectory))
            {
                Logger.Log($"Could not determine parent directory of: {currentDirectory}");
            }
            else
            {
                if (TryFindInDirectory(parentDirectory, out servicePath))
                {
                    Logger.Log($"Service executable found in parent directory: {servicePath}");
                    return servicePath;
                }

                // For an assembly at C:\App\bin\x.dll, the current directory is C:\App\bin, the
                // parent is C:\App, and this probes C:\App\welvidex.updater.
                string bundleFolderPath = _fileSystem.CombinePath(parentDirectory, "welvidex.updater");
                if (_fileSystem.DirectoryExists(bundleFolderPath))
                {
                    if (TryFindInDirectory(bundleFolderPath, out servicePath))
                    {
                        Logger.Log($"Service executable found in bundle folder: {servicePath}");
                        return servicePath;
                    }
                }

                // Continuing that example, the grandparent is C:\, so the next probe is
                // C:\welvidex.updater, and the great-grandparent of a root is null, which ends the
                // upward walk.
                string grandparentDirectory = _fileSystem.GetParentDirectory(parentDirectory);

                if (!string.IsNullOrEmpty(grandparentDirectory))
                {
                    string grandParentBundleFolder = _fileSystem.CombinePath(grandparentDirectory, "welvidex.updater");
                    if (_fileSystem.DirectoryExists(grandParentBundleFolder))
                    {
                        if (TryFindInDirectory(grandParentBundleFolder, out servicePath))
                        {
                            Logger.Log($"Service executable found in grandparent's bundle folder: {servicePath}");
                            return servicePath;
                        }
                    }

                    string greatGrandparentDirectory = _fileSystem.GetParentDirectory(grandparentDirectory);
                    if (!string.IsNullOrEmpty(greatGrandparentDirectory))
                    {
                        string greatGrandparentBundleFolder = _fileSystem.CombinePath(greatGrandparentDirectory, "welvidex.updater");
                        if (_fileSystem.DirectoryExists(greatGrandparentBundleFolder))
                        {
                            if (TryFindInDirectory(greatGrandparentBundleFolder, out servicePath))
                            {
                                Logger.Log($"Service executable found in great-grandparent's bundle folder: {servicePath}");
                                return servicePath;
                            }
                        }
                    }
                }
            }

            // Reached whenever no directory probe matched, including when the parent directory
            // could not be determined.
            if (TryGetServicePathFromRegistry(out servicePath))
            {
                Logger.Log($"Service executable path retrieved from registry: {servicePath}");
                return servicePath;
            }

            Logger.Log($"Service executable not found in any strategy, using assembly location: {assemblyLocation}");
            return string.Empty;
        }

        /// <summary>
        /// Attempts to retrieve the path to the service from the Windows Registry.
        /// </summary>
        /// <param name="servicePath">When this method returns, contains the path to the service if found; otherwise, empty string.</param>
        /// <returns>True if the path was successfully retrieved from registry; otherwise, false.</returns>
        private bool TryGetServicePathFromRegistry(out string servicePath)
        {
            // Assigned first because an out parameter must be set on every return path, including
            // the early false returns.
            servicePath = string.Empty;
            
            if (!RuntimeInformation.IsOSPlatform(OSPlatform.Windows))
            {
                return false;
            }
            
            try
            {
                // The 64-bit view keeps a 32-bit process from being redirected to the WOW6432Node
                // copy of the key.
                using (RegistryKey hklm = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry64))
                using (RegistryKey key = hklm.OpenSubKey(@"SOFTWARE\Welvidex\Updater"))
                {
                    if (key == null)
                    {
                        return false;
                    }

                    // The "as string" cast gives null for a value that is not a string, such as a
                    // DWORD, which then fails the check below.
                    string path = key.GetValue(Core.Constants.UpdaterConstants.REGISTRY_SERVICE_PATH_VALUE) as string;
                    
                    // A registry value that names a file no longer on disk is rejected.
                    if (!string.IsNullOrEmpty(path) && _fileSystem.FileExists(path))
                    {
                        servicePath = path;
                        return true;
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception, for example from denied access, is logged and turned into a false
                // result.
                Logger.Log($"Error reading registry: {LogSanitizer.SanitizeException(ex)}");
            }

            return false;
        }

        /// <summary>
        /// Attempts to find the service executable in the specified directory.
        /// </summary>
        /// <param name="directory">The directory to search in.</param>
        /// <param name="servicePath">When this method returns, contains the service path if found, otherwise empty string.</param>
        /// <returns>True if the service executable is found; otherwise, false.</returns>
        private bool TryFindInDirectory(string directory, out string servicePath)
        {
            // The out value holds the combined candidate path whether or not the file exists, so
            // only the return value signals a match.
            servicePath = _fileSystem.CombinePath(directory, "Welvidex.Updater.Service.exe");
            return _fileSystem.FileExists(servicePath);
        }
    }
}
