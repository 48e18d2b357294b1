namespace Welvidex.Updater.Gui.Helpers;

/// <summary>
/// The colours of the updater's states, usable both as a GDI+ colour (tray overlay) and as a WPF brush (progress bars).
/// </summary>
internal static class UiColors
{
    public static UiColor PendingColor { get; } = new(0x9E, 0x9E, 0x9E);

    public static UiColor DownloadingColor { get; } = new(0x00, 0x78, 0xD4);

    public static UiColor InstallingColor { get; } = new(0xF7, 0x93, 0x1E);

    public static UiColor UpdatesAvailableColor { get; } = new(0x10, 0x7C, 0x10);
}

internal readonly record struct UiColor(byte R, byte G, byte B)
{
    public static implicit operator System.Drawing.Color(UiColor color) => System.Drawing.Color.FromArgb(color.R, color.G, color.B);

    public static implicit operator System.Windows.Media.Brush(UiColor color) =>
        new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(color.R, color.G, color.B));
}
