/*
 * Keeps download progress in memory, keyed by product name and version joined into one string, in
 * two concurrent maps: a plain percentage and a detailed record with speed and time remaining.
 * Detailed updates write both maps so the percentage lookup stays current, while plain updates
 * touch only the percentage map. Removal and clearing act on both maps.
 */
using System.Collections.Concurrent;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Service.Services.Downloads;

/// <summary>
/// Implementation of download progress tracker using concurrent dictionaries
/// Tracks progress per product in memory
/// </summary>
internal sealed class DownloadProgressTracker : IDownloadProgressTracker
{
    /// <summary>
    /// Percentage per key, written by both update methods.
    /// </summary>
    private readonly ConcurrentDictionary<string, int> _progressMap = new();
    private readonly ConcurrentDictionary<string, DetailedProgress> _detailedProgressMap = new();

    public void UpdateProgress(string productName, PartialVersion currentVersion, int progress)
    {
        string key = GetKey(productName, currentVersion);
        // Overwrites any earlier value, so only the latest report is kept; the value is not
        // range-checked.
        _progressMap[key] = progress;
    }

    public int? GetProgress(string productName, PartialVersion currentVersion)
    {
        string key = GetKey(productName, currentVersion);
        if (_progressMap.TryGetValue(key, out int progress))
        {
            return progress;
        }
        // Null means nothing has been recorded for this product and version, which is distinct
        // from 0 percent.
        return null;
    }

    public void RemoveProgress(string productName, PartialVersion currentVersion)
    {
        string key = GetKey(productName, currentVersion);
        _progressMap.TryRemove(key, out _);
        _detailedProgressMap.TryRemove(key, out _);
    }

    public void ClearAll()
    {
        _progressMap.Clear();
        _detailedProgressMap.Clear();
    }

    public void UpdateDetailedProgress(string productName, PartialVersion currentVersion, DownloadProgress progress)
    {
        string key = GetKey(productName, currentVersion);

        // Update detailed progress
        _detailedProgressMap[key] = new DetailedProgress
        {
            ProgressPercentage = progress.ProgressPercentage,
            DownloadSpeed = progress.DownloadSpeed,
            EstimatedTimeRemainingSeconds = progress.EstimatedTimeRemainingSeconds
        };

        // Also update simple progress
        _progressMap[key] = progress.ProgressPercentage;
    }

    public DetailedProgress? GetDetailedProgress(string productName, PartialVersion currentVersion)
    {
        string key = GetKey(productName, currentVersion);
        return _detailedProgressMap.TryGetValue(key, out DetailedProgress? progress) ? progress : null;
    }

    private static string GetKey(string productName, PartialVersion currentVersion)
    {
        // The version is rendered as PartialVersion formats itself, so a name "App" with a version
        // shown as "1.2" gives the key "App:1.2".
        return $"{productName}:{currentVersion}";
    }
}
