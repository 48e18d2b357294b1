using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.Gui.Interfaces;

/// <summary>
/// One running operation shown in the tray tooltip (a check, a download, an install, an available update).
/// </summary>
internal record TrayIconOperation
{
    public string ProductName { get; init; } = string.Empty;

    public FullVersion? TargetVersion { get; init; }

    public TrayIconStatus Status { get; init; }

    public int? Progress { get; init; }

    public double? DownloadSpeed { get; init; }

    public double? EtaSeconds { get; init; }

    public DateTimeOffset StartedAt { get; init; } = DateTimeOffset.Now;

    public static TrayIconOperation ForChecking(string productName) =>
        new() { ProductName = productName, Status = TrayIconStatus.Idle };

    public static TrayIconOperation ForSkipped(string productName) =>
        new() { ProductName = productName, Status = TrayIconStatus.Idle };

    public static TrayIconOperation ForAvailable(string productName, FullVersion currentVersion, FullVersion targetVersion) =>
        new() { ProductName = productName, TargetVersion = targetVersion, Status = TrayIconStatus.UpdatesAvailable };

    public static TrayIconOperation ForDownloading(string productName, FullVersion? targetVersion, int? progress,
        double? downloadSpeed = null, double? etaSeconds = null) =>
        new() { ProductName = productName, TargetVersion = targetVersion, Status = TrayIconStatus.Downloading, Progress = progress,
                DownloadSpeed = downloadSpeed, EtaSeconds = etaSeconds };

    public static TrayIconOperation ForInstalling(string productName, FullVersion? targetVersion, int? progress, DateTimeOffset startedAt) =>
        new() { ProductName = productName, TargetVersion = targetVersion, Status = TrayIconStatus.Installing, Progress = progress, StartedAt = startedAt };
}
