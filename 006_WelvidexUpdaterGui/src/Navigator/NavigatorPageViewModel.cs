using System.Collections.ObjectModel;
using Welvidex.Updater.Gui.Helpers;
using Welvidex.Updater.Gui.ViewModels;

namespace Welvidex.Updater.Gui.Navigator;

/// <summary>
/// Base of a page shown in a navigator window: title, menu entries, and activation hooks.
/// </summary>
internal abstract class NavigatorPageViewModel : ViewModelBase
{
    private string _title = string.Empty;
    private bool _hasMenuSubButtons;

    public string Title
    {
        get => _title;
        set => SetProperty(ref _title, value);
    }

    public INavigationService? NavigationService { get; set; }

    public ObservableCollection<PageActionButton> MenuSubButtons { get; } = new();

    public bool HasMenuSubButtons
    {
        get => _hasMenuSubButtons;
        set => SetProperty(ref _hasMenuSubButtons, value);
    }

    public virtual void Refresh()
    {
    }

    public virtual void OnPageActivated()
    {
    }

    public virtual void OnPageDeactivated()
    {
    }
}
