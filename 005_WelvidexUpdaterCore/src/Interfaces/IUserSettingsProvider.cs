using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Core.Interfaces
{
    /// <summary>
    /// Interface for managing user settings from registry.
    /// Provides access to user-configurable options like update strategy.
    /// </summary>
    internal interface IUserSettingsProvider
    {
        /// <summary>
        /// Gets the current user settings with caching for performance
        /// </summary>
        /// <returns>Task with user settings instance</returns>
        Task<UserSettings> GetSettingsAsync();

        /// <summary>
        /// Saves user settings to registry and updates cache
        /// </summary>
        /// <param name="settings">Settings to save</param>
        /// <returns>Task</returns>
        Task SaveSettingsAsync(UserSettings settings);

        /// <summary>
        /// Event raised when user settings change
        /// </summary>
        event EventHandler<UserSettings>? SettingsChanged;
    }
}
