namespace Welvidex.Updater.Core.Enums
{
    /// <summary>
    /// Defines the various states a package download can be in.
    /// </summary>
    internal enum DownloadState
    {
        /// <summary>
        /// The download is pending and has not yet started.
        /// </summary>
        Pending = 0,

        /// <summary>
        /// The package is currently being downloaded.
        /// </summary>
        Downloading = 1,
        /// <summary>
        /// The package has been successfully downloaded.
        /// </summary>
        Downloaded = 2,

        /// <summary>
        /// The package has been successfully downloaded and verified.
        /// </summary>
        Verified = 3,

        /// <summary>
        /// The download has failed.
        /// </summary>
        Failed = 4,

        /// <summary>
        /// The package is currently being installed.
        /// </summary>
        Installing = 5,

        /// <summary>
        /// The package has been successfully installed.
        /// </summary>
        Installed = 6,

        /// <summary>
        /// A new update is available but not yet downloaded.
        /// </summary>
        AvailableUpdate = 7,

        /// <summary>
        /// The user chose to skip this update.
        /// </summary>
        SkippedUpdate = 8
    }
}
