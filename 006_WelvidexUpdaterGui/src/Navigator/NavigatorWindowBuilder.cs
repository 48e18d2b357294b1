using System.Windows;
using Welvidex.Updater.Translations;

namespace Welvidex.Updater.Gui.Navigator;

/// <summary>
/// Builds a navigator window: translated title, start page and its view model.
/// </summary>
internal class NavigatorWindowBuilder(ITranslator translator, IServiceProvider? serviceProvider)
{
    private string _title = string.Empty;
    private FrameworkElement? _startPage;
    private NavigatorPageViewModel? _startViewModel;

    public NavigatorWindowBuilder WithTitleKey(string titleKey)
    {
        var title = titleKey;
        translator.StaticTranslateStringFromMdb(titleKey, titleKey, 100, ref title);
        _title = title;
        return this;
    }

    public NavigatorWindowBuilder WithStartPage(FrameworkElement page, NavigatorPageViewModel viewModel)
    {
        _startPage = page;
        _startViewModel = viewModel;
        return this;
    }

    public NavigatorWindow Build()
    {
        var window = new NavigatorWindow(serviceProvider) { Title = _title };
        if (_startPage is not null && _startViewModel is not null)
        {
            window.ShowPage(_startPage, _startViewModel);
        }

        return window;
    }
}
