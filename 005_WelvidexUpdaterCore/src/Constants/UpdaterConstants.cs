using System;

namespace Welvidex.Updater.Core.Constants
{
    /// <summary>
    /// Constants used across the Welvidex Updater application
    /// </summary>
    internal static class UpdaterConstants
    {
        /// <summary>
        /// Named pipe name for communication between components
        /// </summary>
        public const string PIPE_NAME = "WelvidexUpdaterPipe";

        /// <summary>
        /// Service name
        /// </summary>
        public const string SERVICE_BASE_NAME = "Welvidex.Updater.Service";

        /// <summary>
        /// Service executable name
        /// </summary>
        public const string SERVICE_EXECUTABLE_NAME = "Welvidex.Updater.Service.exe";

        /// <summary>
        /// Service dll name
        /// </summary>
        public const string SERVICE_DLL_NAME = "Welvidex.Updater.Service.dll";

        /// <summary>
        /// Default communication timeout in milliseconds
        /// </summary>
        public const int DEFAULT_COMMUNICATION_TIMEOUT = 5000;

        /// <summary>
        /// Timeout for checking if service is running in milliseconds
        /// </summary>
        public const int SERVICE_CHECK_TIMEOUT = 1000;

        /// <summary>
        /// Timeout for request handling in service in milliseconds
        /// </summary>
        public const int REQUEST_HANDLING_TIMEOUT = 30000;

        /// <summary>
        /// Seconds of timeout added per megabyte of file size
        /// </summary>
        public const int TIMEOUT_SECONDS_PER_MB = 15;

        /// <summary>
        /// Default download timeout in seconds (1 hour)
        /// </summary>
        public const int DEFAULT_DOWNLOAD_TIMEOUT = 3600;

        /// <summary>
        /// Minimum download timeout in seconds (1 minute)
        /// </summary>
        public const int MIN_DOWNLOAD_TIMEOUT = 60;

        /// <summary>
        /// Buffer size for download streams
        /// </summary>
        public const int DOWNLOAD_BUFFER_SIZE = 8192;

        /// <summary>
        /// Timeout for individual stream read operations during file download in seconds
        /// </summary>
        public const int DOWNLOAD_READ_TIMEOUT_SECONDS = 60;

        /// <summary>
        /// Base timeout for checking if the download source is reachable before downloading the file, in seconds
        /// </summary>
        public const int DOWNLOAD_CONNECT_TIMEOUT_SECONDS = 30;

        /// <summary>
        /// Minimum speed (kilo bytes per second) value for download failure check
        /// </summary>
        public const int MIN_THROTTLE_DOWNLOAD_SPEED_KBPS = 250;

        /// <summary>
        /// Maximum number of retries when a mid-download network failure occurs
        /// </summary>
        public const int DOWNLOAD_MAX_RETRIES = 5;

        /// <summary>
        /// Base delay in seconds between download retries
        /// </summary>
        public const int DOWNLOAD_RETRY_BASE_DELAY_SECONDS = 5;

        /// <summary>
        /// Bytes of successful progress that resets the retry counter, so long downloads don't exhaust retries across unrelated transient errors
        /// </summary>
        public const long DOWNLOAD_RETRY_RESET_BYTES = 1_048_576; // 1 MB

        /// <summary>
        /// Maximum number of retries for metadata-phase network operations
        /// </summary>
        public const int DOWNLOAD_METADATA_MAX_RETRIES = 3;

        /// <summary>
        /// Registry key path for updater settings
        /// </summary>
        public const string REGISTRY_KEY_PATH = @"SOFTWARE\Welvidex\Updater";

        /// <summary>
        /// Registry value name for service executable path
        /// </summary>
        public const string REGISTRY_SERVICE_PATH_VALUE = "ServiceExecutablePath";

        /// <summary>
        /// Registry value name that disables manual update operations (run-now, check for updates, request updates)
        /// </summary>
        public const string REGISTRY_DISABLE_MANUAL_UPDATES_VALUE = "DisableManualUpdates";

        /// <summary>
        /// Autorun registry key path
        /// </summary>
        public const string AUTORUN_REGISTRY_KEY = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Run";

        /// <summary>
        /// Autorun entry name
        /// </summary>
        public const string AUTORUN_ENTRY_NAME = "WelvidexUpdater";

        /// <summary>
        /// Downloads folder name within ProgramData
        /// </summary>
        public const string DOWNLOADS_FOLDER_NAME = "WelvidexUpdater";

        /// <summary>
        /// Self-updater component name
        /// </summary>
        public const string SELF_UPDATER_COMPONENT_NAME = "WelvidexUpdater";

        /// <summary>
        /// Self-updater component display name
        /// </summary>
        public const string SELF_UPDATER_COMPONENT_DISPLAY_NAME = "Welvidex Updater";

        /// <summary>
        /// Cooldown in seconds between forced self-update checks
        /// </summary>
        public const int FORCE_UPDATE_CHECK_COOLDOWN_SECONDS = 20;

        /// <summary>
        /// Translation key of the manager window's title
        /// </summary>
        public const string WindowTitleKey = "interface_window_title";

        /// <summary>
        /// Registry value name for updater environment used in API endpoints
        /// </summary>
        public const string REGISTRY_ENVIRONMENT_VALUE = "Environment";

        /// <summary>
        /// Test environment value used to build API base URL
        /// </summary>
        public const string ENVIRONMENT_TEST = "test";

        /// <summary>
        /// Local environment value used to build API base URL
        /// </summary>
        public const string ENVIRONMENT_LOCAL = "local";

        /// <summary>
        /// Production environment value used to build API base URL
        /// </summary>
        public const string ENVIRONMENT_PRODUCTION = "production";

        /// <summary>
        /// Production base URL for API endpoints.
        /// </summary>
        public const string PRODUCTION_BASE_URL = "https://updates.vendor.example";

        /// <summary>
        /// Test base URL for API endpoints.
        /// </summary>
        public const string TEST_BASE_URL = "https://test.updates.vendor.example";

        /// <summary>
        /// Local base URL for API endpoints.
        /// </summary>
        public const string LOCAL_BASE_URL = "https://localhost:7169";

        /// <summary>
        /// Constants for latest API endpoint values
        /// </summary>
        public static class LatestApiEndpoints
        {
            private const string API_VERSION = "v1";

            /// <summary>
            /// Get the url endpoint for queries to the GetProductUpdates API method
            /// </summary>
            /// <param name="productName">Product name to query</param>
            /// <returns></returns>
            public static string GetProductUpdatesEndpoint(string productName)
            {
                if (string.IsNullOrEmpty(productName))
                    throw new ArgumentNullException(nameof(productName), "Product name cannot be a null or empty string");

                var encodedProduct = Uri.EscapeDataString(productName);

                return $"/api/{API_VERSION}/versions/filterByLatest/{encodedProduct}";
            }
        }
    }
}
