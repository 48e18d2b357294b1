using Welvidex.Updater.Core.Constants;

namespace Welvidex.Updater.Gui.Helpers;

/// <summary>
/// Glyphs (Segoe MDL2) shown beside a product: updater itself, application, component.
/// </summary>
internal static class ProductStatusIcons
{
    public const string UP_DOWN = SegoeMdl2Icons.Sync;

    public const string UP_DOWN_RED = SegoeMdl2Icons.Refresh;

    public const string DOWN = SegoeMdl2Icons.Download;
}
