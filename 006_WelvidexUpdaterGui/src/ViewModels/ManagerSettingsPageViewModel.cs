using Microsoft.Extensions.Logging;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Gui.Navigator;
using Welvidex.Updater.Translations;

namespace Welvidex.Updater.Gui.ViewModels;

/// <summary>
/// View model of the manager's settings page (skip preferences and user settings).
/// </summary>
internal class ManagerSettingsPageViewModel : NavigatorPageViewModel
{
    public const string PageKey = "ManagerSettings";

    public ManagerSettingsPageViewModel(
        ILogger<ManagerSettingsPageViewModel> logger,
        ITranslator translator,
        IUpdateSkipPreferenceManager skipPreferenceManager,
        IUserSettingsProvider userSettingsProvider,
        IUpdaterService updaterService)
    {
        Logger = logger;
        SkipPreferenceManager = skipPreferenceManager;
        UserSettingsProvider = userSettingsProvider;
        UpdaterService = updaterService;
        var title = "Settings";
        translator.StaticTranslateString(title, ref title);
        Title = title;
    }

    public ILogger<ManagerSettingsPageViewModel> Logger { get; }

    public IUpdateSkipPreferenceManager SkipPreferenceManager { get; }

    public IUserSettingsProvider UserSettingsProvider { get; }

    public IUpdaterService UpdaterService { get; }
}
