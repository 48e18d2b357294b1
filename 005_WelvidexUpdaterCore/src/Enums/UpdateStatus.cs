namespace Welvidex.Updater.Core.Enums
{
    /// <summary>
    /// Represents the status of a product update
    /// </summary>
    internal enum UpdateStatus
    {
        /// <summary>No update activity (normal state for app registry)</summary>
        None,

        /// <summary>Checking for product updates (app registry only)</summary>
        Checking,

        /// <summary>Update is available for installation</summary>
        Available,

        /// <summary>Downloading update files (app registry only)</summary>
        Downloading,

        /// <summary>Update files downloaded, ready for installation</summary>
        Downloaded,

        /// <summary>Installing update (app registry only)</summary>
        Installing,

        /// <summary>Update successfully installed</summary>
        Installed,

        /// <summary>Update operation failed</summary>
        Failed,

        /// <summary>Update operation was cancelled</summary>
        Cancelled,

        /// <summary>Product is registered and up to date: nothing to do</summary>
        UpToDate,

        /// <summary>Installation lock is held by another operation</summary>
        LockNotAcquired,

        /// <summary>Update operation failed for an unexpected reason</summary>
        UnknownError
    }
}
