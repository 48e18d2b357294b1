using System.Windows.Input;

namespace Welvidex.Updater.Gui.Helpers;

/// <summary>
/// A menu or drop-down entry of a page: its text and the command it runs.
/// </summary>
internal class PageActionButton
{
    public object? ButtonContent { get; set; }

    public ICommand? Command { get; set; }
}
