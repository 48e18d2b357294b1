using System.Windows.Shell;

namespace Welvidex.Updater.Gui.Navigator;

/// <summary>
/// What a page may ask of the window that hosts it.
/// </summary>
internal interface INavigationService
{
    IServiceProvider? ServiceProvider { get; }

    void NavigateTo(string pageKey, NavigatorPageViewModel viewModel);

    void SetTaskbarProgress(TaskbarItemProgressState state, double value);
}
