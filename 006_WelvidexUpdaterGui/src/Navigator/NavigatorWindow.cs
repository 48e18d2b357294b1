using System.Windows;
using System.Windows.Controls;
using System.Windows.Shell;

namespace Welvidex.Updater.Gui.Navigator;

/// <summary>
/// Window that hosts the updater's pages one at a time, each a view with its page view model as data context.
/// </summary>
internal class NavigatorWindow : Window, INavigationService
{
    private NavigatorPageViewModel? _currentViewModel;

    public NavigatorWindow(IServiceProvider? serviceProvider)
    {
        ServiceProvider = serviceProvider;
        TaskbarItemInfo = new TaskbarItemInfo();
        Closed += (_, _) => _currentViewModel?.OnPageDeactivated();
    }

    public IServiceProvider? ServiceProvider { get; }

    public void ShowPage(FrameworkElement view, NavigatorPageViewModel viewModel)
    {
        _currentViewModel?.OnPageDeactivated();
        _currentViewModel = viewModel;
        viewModel.NavigationService = this;
        view.DataContext = viewModel;
        Content = view;
        viewModel.OnPageActivated();
    }

    public void NavigateTo(string pageKey, NavigatorPageViewModel viewModel)
    {
        ShowPage(new ContentControl { Tag = pageKey }, viewModel);
    }

    public void SetTaskbarProgress(TaskbarItemProgressState state, double value)
    {
        TaskbarItemInfo.ProgressState = state;
        TaskbarItemInfo.ProgressValue = value;
    }
}
