/*
 * Backs the manager home page by turning stored product registrations and download states into two
 * bound lists of display rows. These rows carry translated text, icons, progress and a sort order.
 * Refresh drives each update: it reads the manual update policy into three flags, then starts both
 * list loads on the UI thread. Each load merges its rows into the existing collection through
 * SmartCollectionUpdater. Refresh runs every two seconds while the page is active, and after a
 * forced update check starts. Row commands pass the row's product and versions to the updater
 * service and then reload the downloads, which also drive the taskbar progress.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Media;
using System.Windows.Shell;
using System.Windows.Threading;
using Welvidex.Updater.Core.Enums;
using Welvidex.Updater.Core.Interfaces;
using Welvidex.Updater.Core.Models;
using Welvidex.Updater.Gui.Commands;
using Welvidex.Updater.Gui.Helpers;
using Welvidex.Updater.Gui.Navigator;
using Welvidex.Updater.Gui.Utilities;
using Welvidex.Updater.Translations;
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;

namespace Welvidex.Updater.Gui.ViewModels;

/// <summary>
/// View model for the Manager Home page.
/// Displays registered products and download status with progress tracking.
/// Auto-refreshes every 2 seconds while the page is active.
/// </summary>
internal class ManagerHomePageViewModel : NavigatorPageViewModel
{
    private readonly ILogger<ManagerHomePageViewModel> _logger;

    private readonly IProductStorageProvider _storageProvider;

    private readonly IUpdateSkipPreferenceManager _skipPreferenceManager;

    private readonly IDownloadProgressTracker _progressTracker;

    private readonly IUserSettingsProvider _userSettingsProvider;

    private readonly IUpdaterService _updaterService;

    private readonly IManualUpdatePolicyProvider _policyProvider;

    /// <summary>
    /// Null while the page is inactive. StartAutoRefresh creates it and StopAutoRefresh clears it,
    /// so a non-null value also means auto-refresh is running.
    /// </summary>
    private DispatcherTimer? _autoRefreshTimer;

    /// <summary>
    /// Set only through IsManagedByAdmin, which UpdatePolicyState writes on each Refresh.
    /// </summary>
    private bool _isManagedByAdmin;

    /// <summary>
    /// Read directly by LoadActiveDownloadsAsync to decide whether rows get an install button.
    /// Refresh updates it before starting that load.
    /// </summary>
    private bool _isViewOnlyMode;

    /// <summary>
    /// True for every policy mode except Allowed.
    /// </summary>
    private bool _isManualUpdatesDisabled;

    /// <summary>
    /// Command to install the selected update.
    /// </summary>
    private RelayCommand? _installCommand;

    /// <summary>
    /// Like _installCommand, created on first read of its public property.
    /// </summary>
    private RelayCommand? _laterCommand;

    private RelayCommand? _skipBuildCommand;

    private RelayCommand? _neverForProductCommand;

    /// <summary>
    /// Stays null until CheckForUpdatesCommand is first read, which is why Refresh and
    /// OnCheckForUpdates use ?. when raising CanExecuteChanged.
    /// </summary>
    private RelayCommand? _checkForUpdatesCommand;

    /// <summary>
    /// These label properties have no setters and return fields that LoadTranslations fills through
    /// out arguments. Their change notifications therefore come only from the explicit
    /// OnPropertyChanged calls there.
    /// </summary>
    public string WindowTitle => _windowTitle;

    public string HeaderText => _headerText;

    public string RegisteredProductsHeader => _registeredProductsHeader;

    public string DownloadStatusHeader => _downloadStatusHeader;

    public string NameHeader => _nameHeader;

    public string VersionHeader => _versionHeader;

    public string BuildHeader => _buildHeader;

    public string LastCheckedHeader => _lastCheckedHeader;

    public string TargetVersionHeader => _targetVersionHeader;

    public string StatusHeader => _statusHeader;

    public string ProgressHeader => _progressHeader;

    public string ErrorMessageHeader => _errorMessageHeader;

    public string NoProductsText => _noProductsText;

    public string NoDownloadsText => _noDownloadsText;

    public string InstallButtonText => _installButtonText;

    public string AvailableUpdatesHeader => _availableUpdatesHeader;

    public string StatusLabel => _statusLabel;

    public string ApplicationText => _applicationText;

    public string ComponentText => _componentText;

    public string NoUpdatesAvailableText => _noUpdatesAvailableText;

    public string ReleaseDateLabel => _releaseDateLabel;

    /// <summary>
    /// Filled by LoadTranslations and exposed through CheckForUpdatesTooltip.
    /// </summary>
    private string _checkForUpdatesTooltip = string.Empty;

    /// <summary>
    /// Gets the translator instance.
    /// </summary>
    private ITranslator StringTranslatorCs { get; }

    /// <summary>
    /// Label backing fields start as empty strings, so bindings read a non-null value before
    /// LoadTranslations writes them.
    /// </summary>
    private string _windowTitle = string.Empty;

    private string _headerText = string.Empty;

    private string _registeredProductsHeader = string.Empty;

    private string _downloadStatusHeader = string.Empty;

    private string _nameHeader = string.Empty;

    private string _versionHeader = string.Empty;

    private string _buildHeader = string.Empty;

    private string _lastCheckedHeader = string.Empty;

    private string _targetVersionHeader = string.Empty;

    private string _statusHeader = string.Empty;

    private string _progressHeader = string.Empty;

    private string _errorMessageHeader = string.Empty;

    private string _noProductsText = string.Empty;

    private string _noDownloadsText = string.Empty;

    private string _installButtonText = string.Empty;

    private string _availableUpdatesHeader = string.Empty;

    private string _statusLabel = string.Empty;

    private string _applicationText = string.Empty;

    private string _componentText = string.Empty;

    private string _noUpdatesAvailableText = string.Empty;

    private string _releaseDateLabel = string.Empty;

    /// <summary>
    /// Set once by InitializeEnvironmentWarning during construction. The auto-property setter
    /// raises no change notification, so bindings see the value the constructor left.
    /// </summary>
    public bool ShowEnvironmentWarning { get; private set; }

    private string _environmentWarningText = string.Empty;

    public string EnvironmentWarningText => _environmentWarningText;

    /// <summary>
    /// The three policy flags are written together by UpdatePolicyState. Each goes through
    /// SetProperty so bound views are notified.
    /// </summary>
    public bool IsManagedByAdmin
    {
        get => _isManagedByAdmin;
        private set => SetProperty(ref _isManagedByAdmin, value, nameof(IsManagedByAdmin));
    }

    public bool IsViewOnlyMode
    {
        get => _isViewOnlyMode;
        private set => SetProperty(ref _isViewOnlyMode, value, nameof(IsViewOnlyMode));
    }

    public bool IsManualUpdatesDisabled
    {
        get => _isManualUpdatesDisabled;
        private set => SetProperty(ref _isManualUpdatesDisabled, value, nameof(IsManualUpdatesDisabled));
    }

    /// <summary>
    /// Translated in LoadTranslations; no code here formats or changes it afterwards.
    /// </summary>
    private string _managedByAdminText = string.Empty;

    public string ManagedByAdminText => _managedByAdminText;

    private string _viewOnlyInfoText = string.Empty;

    public string ViewOnlyInfoText => _viewOnlyInfoText;

    /// <summary>
    /// Built on first read, which happens in the constructor when the dropdown is filled, so the
    /// dropdown button and any binding share one instance. It is enabled only when its parameter is
    /// a DownloadStateDisplay whose ShowInstallButton is true.
    /// </summary>
    public RelayCommand InstallCommand => _installCommand ??= new RelayCommand(OnInstall, CanInstall);

    /// <summary>
    /// Later, skip build and never for product all use CanInstall, so they become available on
    /// exactly the same rows as Install.
    /// </summary>
    public RelayCommand LaterCommand => _laterCommand ??= new RelayCommand(OnLater, CanInstall);

    public RelayCommand SkipBuildCommand => _skipBuildCommand ??= new RelayCommand(OnSkipBuild, CanInstall);

    public RelayCommand NeverForProductCommand => _neverForProductCommand ??= new RelayCommand(OnNeverForProduct, CanInstall);

    /// <summary>
    /// CanExecute asks the updater service on every query. Nothing here observes that value
    /// changing, so Refresh and OnCheckForUpdates raise CanExecuteChanged to make the button
    /// re-query it.
    /// </summary>
    public RelayCommand CheckForUpdatesCommand => _checkForUpdatesCommand ??= new RelayCommand(
        OnCheckForUpdates,
        _ => _updaterService.CanForceUpdateCheck);

    public string CheckForUpdatesTooltip => _checkForUpdatesTooltip;

    /// <summary>
    /// Constant, since the constructor always adds the four install dropdown entries below.
    /// </summary>
    public bool InstallDropdownHasSubButtons => true;

    /// <summary>
    /// Filled once in the constructor in the order install, later, skip build, never for product.
    /// </summary>
    public System.Collections.ObjectModel.ObservableCollection<PageActionButton> InstallDropdownSubButtons { get; }

    /// <summary>
    /// Gets the collection of registered products to display.
    /// </summary>
    private System.Collections.ObjectModel.ObservableCollection<ProductRegistrationDisplay> _registeredProducts = new();

    /// <summary>
    /// The load methods update this instance's contents in place rather than assigning a new
    /// collection, so bound views keep their existing items.
    /// </summary>
    public System.Collections.ObjectModel.ObservableCollection<ProductRegistrationDisplay> RegisteredProducts
    {
        get => _registeredProducts;
        private set => SetProperty(ref _registeredProducts, value, nameof(RegisteredProducts));
    }

    /// <summary>
    /// Gets the collection of active downloads to display.
    /// </summary>
    private System.Collections.ObjectModel.ObservableCollection<DownloadStateDisplay> _activeDownloads = new();

    /// <summary>
    /// Updated in place by LoadActiveDownloadsAsync, the same way as RegisteredProducts.
    /// </summary>
    public System.Collections.ObjectModel.ObservableCollection<DownloadStateDisplay> ActiveDownloads
    {
        get => _activeDownloads;
        private set => SetProperty(ref _activeDownloads, value, nameof(ActiveDownloads));
    }

    /// <summary>
    /// Initializes a new instance of the ManagerHomePageViewModel class.
    /// </summary>
    /// <param name="logger">Logger for diagnostics.</param>
    /// <param name="translator">Translator for localized text.</param>
    /// <param name="storageProvider">Product storage provider for registered products.</param>
    /// <param name="skipPreferenceManager">Manager for update skip preferences.</param>
    /// <param name="progressTracker">Download progress tracker.</param>
    /// <param name="userSettingsProvider">User settings provider for skip preferences and selected date time format.</param>
    /// <param name="updaterService">Updater service for network availability checks.</param>
    /// <param name="policyProvider">Provider for the local admin manual update policy.</param>
    public ManagerHomePageViewModel(
        ILogger<ManagerHomePageViewModel> logger,
        ITranslator translator,
        IProductStorageProvider storageProvider,
        IUpdateSkipPreferenceManager skipPreferenceManager,
        IDownloadProgressTracker progressTracker,
        IUserSettingsProvider userSettingsProvider,
        IUpdaterService updaterService,
        IManualUpdatePolicyProvider policyProvider)
    {
        // Stores the dependencies before anything else runs, because the command properties and
        // translation calls below read them immediately.
        _logger = logger;
        StringTranslatorCs = translator;
        _storageProvider = storageProvider;
        _skipPreferenceManager = skipPreferenceManager;
        _progressTracker = progressTracker;
        _userSettingsProvider = userSettingsProvider;
        _updaterService = updaterService;
        _policyProvider = policyProvider;

        // Dropdown sub-buttons: install, later, skip this build and never for this product
        InstallDropdownSubButtons = [];

        // Install (default) - Install button triggers InstallCommand
        var installText = string.Empty;
        // Translate writes the looked-up text into the out variable, so the string.Empty
        // initializer is always overwritten by the call.
        StringTranslatorCs.Translate("interface_installButtonText", "interface", 100, out installText);
        InstallDropdownSubButtons.Add(new PageActionButton { ButtonContent = installText, Command = InstallCommand });

        // Install Later
        var laterText = string.Empty;
        // The later entry takes its label from the cancel button's translation key.
        StringTranslatorCs.Translate("interface_cancelButtonText", "interface", 100, out laterText);
        InstallDropdownSubButtons.Add(new PageActionButton { ButtonContent = laterText, Command = LaterCommand });

        // Skip This Build
        var skipText = string.Empty;
        StringTranslatorCs.Translate("interface_skipBuildButtonText", "interface", 100, out skipText);
        InstallDropdownSubButtons.Add(new PageActionButton { ButtonContent = skipText, Command = SkipBuildCommand });

        // Never For This Product
        var neverText = string.Empty;
        StringTranslatorCs.Translate("interface_neverForThisProductButtonText", "interface", 100, out neverText);
        InstallDropdownSubButtons.Add(new PageActionButton { ButtonContent = neverText, Command = NeverForProductCommand });

        // Marks that the page has menu entries; the settings entry is appended to MenuSubButtons
        // at the end of the constructor.
        HasMenuSubButtons = true;
        // Must run before any load, because the rows built during loads copy ApplicationText and
        // ComponentText into their icon tooltips. Translations are loaded only here, so a later
        // language change is not picked up by this instance.
        LoadTranslations();
        // Decides once, at construction, whether the environment banner is shown.
        InitializeEnvironmentWarning();

        // Settings entry in the page menu
        var settingsText = string.Empty;
        StringTranslatorCs.Translate("interface_settingsSubButtonLabel", "interface", 100, out settingsText);
        // Uses the parameterless RelayCommand overload, since opening settings needs no row.
        MenuSubButtons.Add(new PageActionButton { ButtonContent = settingsText, Command = new RelayCommand(OnSettings) });
    }

    private void OnSettings()
    {
        // Resolves a typed logger from the navigation service's provider. It falls back to
        // NullLogger when the service, its provider or the registration is missing, so a lack of
        // logging setup does not stop navigation.
        var logger = NavigationService?.ServiceProvider?.GetService(typeof(ILogger<ManagerSettingsPageViewModel>))
            as ILogger<ManagerSettingsPageViewModel> ?? NullLogger<ManagerSettingsPageViewModel>.Instance;
        // Creates a new settings view model on every call, handing over this page's translator,
        // skip manager, settings provider and updater service. When NavigationService is null,
        // nothing happens.
        NavigationService?.NavigateTo(ManagerSettingsPageViewModel.PageKey, new ManagerSettingsPageViewModel(logger, StringTranslatorCs, _skipPreferenceManager,
            _userSettingsProvider, _updaterService));
    }

    /// <summary>
    /// Determines whether the Install command can execute.
    /// </summary>
    /// <param name="parameter">The DownloadStateDisplay parameter.</param>
    /// <returns>True if execution is allowed.</returns>
    private bool CanInstall(object? parameter)
    {
        // Example: a null parameter, or a row in Downloading state whose ShowInstallButton is
        // false, yields false and disables all four row commands.
        return parameter is DownloadStateDisplay download && download.ShowInstallButton;
    }

    /// <summary>
    /// Installs the selected update, then reloads the downloads.
    /// </summary>
    private async void OnInstall(object? parameter)
    {
        // RelayCommand takes a void delegate, hence async void. The try/catch is needed because an
        // exception escaping an async void method is rethrown on the UI dispatcher.
        if (parameter is not DownloadStateDisplay download)
            return;

        try
        {
            // ConfigureAwait(true) resumes on the UI thread, which the collection updates inside
            // LoadActiveDownloadsAsync require.
            await _updaterService.TriggerInstallationAsync(
                download.ProductName,
                download.CurrentVersion,
                download.TargetVersion).ConfigureAwait(true);
            // Only the download list is reloaded. The registered products are picked up on the
            // next Refresh.
            await LoadActiveDownloadsAsync().ConfigureAwait(true);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to invoke UpdaterService.UnleashWorkflowAsync for {Product}.", download.ProductName);
        }
    }

    /// <summary>
    /// Postpones the selected update, then reloads the downloads.
    /// </summary>
    private async void OnLater(object? parameter)
    {
        // Same shape as OnInstall: a non-row parameter is ignored, and a failure is logged instead
        // of propagated.
        if (parameter is not DownloadStateDisplay download)
            return;

        try
        {
            // Hands the row's product, current version and target version to the service, so the
            // deferral applies to that specific version pair.
            await _updaterService.DeferUpdateAsync(
                download.ProductName,
                download.CurrentVersion,
                download.TargetVersion).ConfigureAwait(true);
            await LoadActiveDownloadsAsync().ConfigureAwait(true);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to invoke UpdaterService.NotifyUpdateLaterAsync for {Product}.", download.ProductName);
        }
    }

    /// <summary>
    /// Skips the selected version, then reloads the downloads.
    /// </summary>
    private async void OnSkipBuild(object? parameter)
    {
        // Same guard and error handling as OnInstall.
        if (parameter is not DownloadStateDisplay download)
            return;

        try
        {
            await _updaterService.SkipBuildAsync(
                download.ProductName,
                download.CurrentVersion,
                download.TargetVersion).ConfigureAwait(true);
            await LoadActiveDownloadsAsync().ConfigureAwait(true);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to invoke UpdaterService.SkipThisVersionAsync for {Product}.", download.ProductName);
        }
    }

    /// <summary>
    /// Stops updates for the selected product, then reloads the downloads.
    /// </summary>
    private async void OnNeverForProduct(object? parameter)
    {
        // Same guard and error handling as OnInstall.
        if (parameter is not DownloadStateDisplay download)
            return;

        try
        {
            // Only the current version is passed, since this preference covers the whole product
            // rather than one target build.
            await _updaterService.NeverUpdateProductAsync(
                download.ProductName,
                download.CurrentVersion).ConfigureAwait(true);
            await LoadActiveDownloadsAsync().ConfigureAwait(true);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to invoke UpdaterService.NeverForThisProductAsync for {Product}.", download.ProductName);
        }
    }

    /// <summary>
    /// Invokes the updater workflow manually, then refreshes the home page on success.
    /// </summary>
    private async void OnCheckForUpdates(object? _)
    {
        try
        {
            // The service reports whether a check actually started. When it did not, no refresh
            // happens, but the finally block still updates the button.
            var checkStarted = await _updaterService.ForceUpdateCheckAsync().ConfigureAwait(true);
            if (checkStarted)
                Refresh();
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to invoke UpdaterService.UnleashWorkflowAsync for check for updates.");
        }
        finally
        {
            // Runs on success, failure and when no check started, so the button always re-reads
            // CanForceUpdateCheck after an attempt.
            _checkForUpdatesCommand?.RaiseCanExecuteChanged();
        }
    }

    /// <summary>
    /// Automatic refresh timer callback for periodic updates.
    /// </summary>
    private async void AutoRefreshTick(object? sender, EventArgs e)
    {
        // DispatcherTimer raises Tick on the UI thread. Refresh returns before its loads complete,
        // so this handler does not wait for them.
        Refresh();
    }

    private void LoadTranslations()
    {
        // Title is set to empty, while WindowTitle and HeaderText below both take the window-title
        // translation.
        Title = string.Empty;
        // Each call writes its field directly through out, bypassing any property setter. That is
        // why the change notifications after these calls are raised by hand.
        StringTranslatorCs.Translate("interface_window_title", "interface", 100, out _windowTitle);
        StringTranslatorCs.Translate("interface_window_title", "interface", 100, out _headerText);
        StringTranslatorCs.Translate("interface_registeredProductsHeader", "interface", 100, out _registeredProductsHeader);
        StringTranslatorCs.Translate("interface_downloadStatusHeader", "interface", 100, out _downloadStatusHeader);
        StringTranslatorCs.Translate("interface_nameHeader", "interface", 100, out _nameHeader);
        StringTranslatorCs.Translate("interface_versionHeader", "interface", 100, out _versionHeader);
        StringTranslatorCs.Translate("interface_buildHeader", "interface", 100, out _buildHeader);
        StringTranslatorCs.Translate("interface_lastCheckedHeader", "interface", 100, out _lastCheckedHeader);
        StringTranslatorCs.Translate("interface_targetVersionHeader", "interface", 100, out _targetVersionHeader);
        StringTranslatorCs.Translate("interface_statusHeader", "interface", 100, out _statusHeader);
        StringTranslatorCs.Translate("interface_progressHeader", "interface", 100, out _progressHeader);
        StringTranslatorCs.Translate("interface_errorMessageHeader", "interface", 100, out _errorMessageHeader);
        StringTranslatorCs.Translate("interface_noProductsText", "interface", 100, out _noProductsText);
        StringTranslatorCs.Translate("interface_noDownloadsText", "interface", 100, out _noDownloadsText);
        StringTranslatorCs.Translate("interface_installButtonText", "interface", 100, out _installButtonText);
        StringTranslatorCs.Translate("interface_availableUpdatesHeader", "interface", 100, out _availableUpdatesHeader);
        StringTranslatorCs.Translate("interface_statusLabel", "interface", 100, out _statusLabel);
        StringTranslatorCs.Translate("interface_applicationText", "interface", 100, out _applicationText);
        StringTranslatorCs.Translate("interface_componentText", "interface", 100, out _componentText);
        StringTranslatorCs.Translate("interface_noUpdatesAvailableText", "interface", 100, out _noUpdatesAvailableText);
        StringTranslatorCs.Translate("interface_releaseDateLabel", "interface", 100, out _releaseDateLabel);
        StringTranslatorCs.Translate("interface_checkForUpdatesTooltip", "interface", 100, out _checkForUpdatesTooltip);
        StringTranslatorCs.Translate("interface_managedByAdminText", "interface", 100, out _managedByAdminText);
        StringTranslatorCs.Translate("interface_viewOnlyInfoText", "interface", 100, out _viewOnlyInfoText);

        // Fire PropertyChanged for the translated headers and labels
        OnPropertyChanged(nameof(WindowTitle));
        OnPropertyChanged(nameof(HeaderText));
        OnPropertyChanged(nameof(RegisteredProductsHeader));
        OnPropertyChanged(nameof(DownloadStatusHeader));
        OnPropertyChanged(nameof(NameHeader));
        OnPropertyChanged(nameof(VersionHeader));
        OnPropertyChanged(nameof(BuildHeader));
        OnPropertyChanged(nameof(LastCheckedHeader));
        OnPropertyChanged(nameof(TargetVersionHeader));
        OnPropertyChanged(nameof(StatusHeader));
        OnPropertyChanged(nameof(ProgressHeader));
        OnPropertyChanged(nameof(ErrorMessageHeader));
        OnPropertyChanged(nameof(NoProductsText));
        OnPropertyChanged(nameof(NoDownloadsText));
        OnPropertyChanged(nameof(InstallButtonText));
        OnPropertyChanged(nameof(AvailableUpdatesHeader));
        OnPropertyChanged(nameof(StatusLabel));
        OnPropertyChanged(nameof(ApplicationText));
        OnPropertyChanged(nameof(ComponentText));
        OnPropertyChanged(nameof(NoUpdatesAvailableText));
        OnPropertyChanged(nameof(ReleaseDateLabel));
    }

    /// <summary>
    /// Shows a warning banner when running in an unmanaged environment.
    /// </summary>
    private void InitializeEnvironmentWarning()
    {
        // Reads the process-wide environment information once, during construction.
        var info = EnvironmentHelper.Current;
        // Every environment other than production shows the banner.
        ShowEnvironmentWarning = !info.IsProduction;

        if (ShowEnvironmentWarning)
        {
            var template = string.Empty;
            StringTranslatorCs.Translate("interface_environmentWarningText", "interface", 100, out template);
            // The translated template's {0} placeholder receives the environment's display name.
            // In production the text stays empty.
            _environmentWarningText = string.Format(template, info.DisplayName);
        }
    }

    /// <summary>
    /// Refreshes the policy state and the displayed products and downloads from storage.
    /// Invoked after UnleashWorkflowAsync succeeds or by periodic auto-refresh.
    /// </summary>
    public override void Refresh()
    {
        // Policy flags are updated first, because the download load started below reads
        // _isViewOnlyMode to decide install buttons.
        UpdatePolicyState();
        _checkForUpdatesCommand?.RaiseCanExecuteChanged();
        // Both loads start together and the combined task is discarded; each load logs its own
        // failures. Both begin on the UI thread and resume there through ConfigureAwait(true), so
        // their collection updates do not run on worker threads.
        _ = Task.WhenAll(LoadRegisteredProductsAsync(), LoadActiveDownloadsAsync());
    }

    private void UpdatePolicyState()
    {
        // Example: ViewOnly gives IsViewOnlyMode and IsManualUpdatesDisabled true. FullyManaged
        // gives IsManagedByAdmin and IsManualUpdatesDisabled true. Allowed clears all three flags.
        var mode = _policyProvider.GetCurrentPolicy();
        IsViewOnlyMode = mode == ManualUpdatePolicyMode.ViewOnly;
        IsManagedByAdmin = mode == ManualUpdatePolicyMode.FullyManaged;
        IsManualUpdatesDisabled = mode != ManualUpdatePolicyMode.Allowed;
    }

    private async Task LoadRegisteredProductsAsync()
    {
        try
        {
            var products = await _storageProvider.GetAllProductsAsync().ConfigureAwait(true);
            // Each stored product becomes one display row, and OrderRegisteredProducts sorts the
            // rows before they are merged.
            var displayProducts = OrderRegisteredProducts(products.Select(product =>
            {
                return new ProductRegistrationDisplay
                {
                    Name = product.Name,
                    DisplayName = product.DisplayName,
                    Version = product.Version,
                    LastCheckedFormatted = FormatLastChecked(product.LastChecked),
                    LastCheckedTooltip = GetSucceededTooltip(product.LastChecked),
                    LastFailedFormatted = FormatLastChecked(product.LastFailedCheck),
                    LastFailedTooltip = GetFailedTooltip(product.LastFailedCheck),
                    IsLastCheckFailed = IsLastFailedMoreRecent(product.LastChecked, product.LastFailedCheck),
                    IsComponent = ProductData.IsComponent(product),
                    Icon = GetProductIcon(product),
                    IconTooltip = ProductData.IsComponent(product) ? ComponentText : ApplicationText,
                };
            })).ToList();

            // Merges the sorted rows into the existing bound collection. PropertyChanged is then
            // raised for the collection property as well.
            SmartCollectionUpdater.SmartUpdate(RegisteredProducts, displayProducts);
            OnPropertyChanged(nameof(RegisteredProducts));
        }
        catch (Exception ex)
        {
            // A failing storage read leaves the previous rows on screen, and only the log records
            // it.
            _logger.LogError(ex, "Failed to load registered products.");
        }
    }

    /// <summary>
    /// Returns the update-status icon for a product: one for the updater itself,
    /// one for components and one for applications or unknown products.
    /// </summary>
    private static string GetProductIcon(ProductRegistration? product)
    {
        // Example: an unregistered download row (null product) and a registered application both
        // get UP_DOWN. The updater's own product gets UP_DOWN_RED before the component test is
        // reached, and any other component gets DOWN.
        if (product is null) return ProductStatusIcons.UP_DOWN;
        if (product.Name == UpdaterService.PRODUCT_NAME)
            return ProductStatusIcons.UP_DOWN_RED;
        if (!ProductData.IsComponent(product))
            return ProductStatusIcons.UP_DOWN;
        return ProductStatusIcons.DOWN;
    }

    private async Task LoadActiveDownloadsAsync()
    {
        try
        {
            // Download states and products are read separately on each call, so display names come
            // from the current registrations.
            var downloads = await _storageProvider.GetAllDownloadStatesAsync().ConfigureAwait(true);
            var products = await _storageProvider.GetAllProductsAsync().ConfigureAwait(true);
            // Rows in Installed or SkippedUpdate state are dropped. The page therefore lists
            // waiting, in-progress and failed entries.
            var activeDownloads = downloads
                .Where(d => d.State != DownloadState.Installed && d.State != DownloadState.SkippedUpdate)
                .ToList();

            // The pending approval request of the test product, if any.
            var latestApprovalRequest = activeDownloads.FirstOrDefault(d => d.ProductName == "WinupdaterTest" && d.State == DownloadState.AvailableUpdate);

            var displayDownloads = new List<DownloadStateDisplay>();
            foreach (var download in activeDownloads)
            {
                // Matches on the exact product name; the first match wins if several registrations
                // share a name.
                var matchingProduct = products.FirstOrDefault(p => p.Name == download.ProductName);
                // Example: a registration with DisplayName "" or no registration at all shows the
                // raw ProductName. A non-empty DisplayName is used as is.
                var displayName = (matchingProduct is not null && !string.IsNullOrEmpty(matchingProduct.DisplayName)) ? matchingProduct.DisplayName : download.ProductName;
                // Awaited once per row. A row covered by a skip preference is shown with IsEnabled
                // false rather than being removed.
                bool isNotSkipped = !await _skipPreferenceManager.ShouldSkipUpdateAsync(download.ProductName, download.CurrentVersion, download.TargetVersion).ConfigureAwait(true);
                // Install is offered only for AvailableUpdate rows, and never in view-only mode.
                var isApprovalRequestPending = !_isViewOnlyMode && download.State == DownloadState.AvailableUpdate;
                int? downloadProgressPercent = null;
                bool isIndeterminate = false;

                Brush? progressBarForegroundBrush = null;
                // Pending and Installing show an indeterminate bar. Downloading takes the
                // tracker's percentage, which may be null, and Verified shows 100. Other states,
                // such as AvailableUpdate and Failed, leave both the percentage and the brush
                // null.
                switch (download.State)
                {
                    case DownloadState.Pending:
                        isIndeterminate = true;
                        progressBarForegroundBrush = UiColors.PendingColor;
                        break;
                    case DownloadState.Downloading:
                        downloadProgressPercent = _progressTracker.GetProgress(download.ProductName, download.CurrentVersion);
                        progressBarForegroundBrush = UiColors.DownloadingColor;
                        break;
                    case DownloadState.Verified:
                        downloadProgressPercent = 100;
                        progressBarForegroundBrush = UiColors.DownloadingColor;
                        break;
                    case DownloadState.Installing:
                        isIndeterminate = true;
                        progressBarForegroundBrush = UiColors.InstallingColor;
                        break;
                    case DownloadState.Installed:
                        downloadProgressPercent = 100;
                        progressBarForegroundBrush = UiColors.InstallingColor;
                        break;
                    default:
                        break;
                }

                // A row is top pending when it belongs to the test product, or when no
                // test-product approval request exists. Example: with such a request present,
                // every other product's row gets HasDeferredUpdate true; without one, no row does.
                var isTopPendingDownload = download.ProductName == "WinupdaterTest" || latestApprovalRequest is null;

                var displayItem = new DownloadStateDisplay
                {
                    ProductName = download.ProductName,
                    DisplayName = displayName,
                    CurrentVersion = download.CurrentVersion,
                    TargetVersion = download.TargetVersion,
                    State = download.State,
                    StateText = TranslateDownloadState(download.State),
                    ProgressText = FormatProgress(download.State, download.ProductName, download.CurrentVersion),
                    ErrorMessage = download.ErrorMessage ?? string.Empty,
                    ShowInstallButton = isApprovalRequestPending,
                    IsEnabled = isNotSkipped,
                    HasDeferredUpdate = !isTopPendingDownload,
                };
                // Unregistered downloads count as applications for sorting, since IsComponent
                // defaults to false.
                displayItem.IsComponent = matchingProduct is not null ? matchingProduct.IsComponent : false;
                displayItem.ProgressPercentage = downloadProgressPercent;
                displayItem.IsIndeterminate = isIndeterminate;
                displayItem.ProgressBarColor = progressBarForegroundBrush;
                displayItem.ReleaseDate = download.ReleaseDate;
                displayItem.ReleaseDateFormatted = FormatReleaseDate(download.ReleaseDate);
                // A MinValue release date gets no tooltip. Otherwise the tooltip shows local time
                // in the current culture's short "g" pattern.
                displayItem.ReleaseDateTooltip = download.ReleaseDate != DateTimeOffset.MinValue
                    ? download.ReleaseDate.ToLocalTime().ToString("g")
                    : string.Empty;
                // A null matchingProduct yields the generic icon and, below, a null tooltip.
                displayItem.Icon = GetProductIcon(matchingProduct);
                displayItem.IconTooltip = matchingProduct is not null
                    ? (ProductData.IsComponent(matchingProduct) ? ComponentText : ApplicationText)
                    : null;

                displayDownloads.Add(displayItem);
            }

            // Sorting happens before the merge, so the collection order matches OrderDownloads
            // after each load.
            var orderedDownloads = OrderDownloads(displayDownloads).ToList();
            SmartCollectionUpdater.SmartUpdate(ActiveDownloads, orderedDownloads);
            OnPropertyChanged(nameof(ActiveDownloads));
            // Receives the sorted list, though only the rows' states and progress affect the
            // taskbar.
            UpdateTaskbarProgressFromDownloads(orderedDownloads);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Failed to load active downloads.");
        }
    }

    /// <summary>
    /// Orders registered products: applications before components, the updater itself after
    /// the other products, then by name.
    /// </summary>
    internal static IOrderedEnumerable<ProductRegistrationDisplay> OrderRegisteredProducts(IEnumerable<ProductRegistrationDisplay> products)
    {
        // Booleans sort false before true, so applications come before components. Within each
        // group the updater's own product sorts last, and the rest sort by DisplayName with the
        // default comparer.
        return products
            .OrderBy(p => p.IsComponent)
            .ThenBy(p => p.Name == UpdaterService.PRODUCT_NAME)
            .ThenBy(p => p.DisplayName);
    }

    /// <summary>
    /// Orders downloads with the updater itself first, then by displayed status,
    /// then applications before components, then by product/component name.
    /// </summary>
    internal static IOrderedEnumerable<DownloadStateDisplay> OrderDownloads(IEnumerable<DownloadStateDisplay> downloads)
    {
        // OrderByDescending on the boolean puts the updater's own product first. Example: an
        // AvailableUpdate row (priority 0) of an application named "b" sorts before a Downloading
        // row (priority 1) of "a". Names are compared without regard to case.
        return downloads
            .OrderByDescending(d => d.ProductName == UpdaterService.PRODUCT_NAME)
            .ThenBy(d => GetDownloadStatePriority(d.State))
            .ThenBy(d => d.IsComponent)
            .ThenBy(d => d.DisplayName, StringComparer.OrdinalIgnoreCase);
    }

    /// <summary>
    /// Waiting and finished states (0) sort before transfers in progress (1). Any state not listed
    /// falls to 2 and sorts last.
    /// </summary>
    internal static int GetDownloadStatePriority(DownloadState state) => state switch
    {
        DownloadState.Pending or DownloadState.Downloading or DownloadState.Verified => 1,
        DownloadState.AvailableUpdate or DownloadState.SkippedUpdate or DownloadState.Installing
            or DownloadState.Installed or DownloadState.Failed => 0,
        _ => 2,
    };

    /// <summary>
    /// Updates the taskbar icon progress bar from the pending downloads.
    /// Clears progress when nothing is pending, shows an indeterminate bar for several
    /// pending items or an indeterminate one, otherwise the download's percentage.
    /// </summary>
    /// <param name="downloads">Active downloads as displayed.</param>
    private void UpdateTaskbarProgressFromDownloads(List<DownloadStateDisplay> downloads)
    {
        // Without a navigation service there is no window to update, so the taskbar is left as it
        // is.
        if (NavigationService is null)
            return;

        // Verified rows are not counted, so a completed download with nothing else running clears
        // the taskbar.
        var relevantDownloads = downloads
            .Where(d => d.State == DownloadState.Pending ||
                        d.State == DownloadState.Downloading ||
                        d.State == DownloadState.Installing)
            .ToList();

        // Show no progress when no relevant downloads exist
        if (relevantDownloads.Count == 0)
        {
            NavigationService.SetTaskbarProgress(TaskbarItemProgressState.None, 0.0);
            return;
        }

        // Multiple pending tasks: indeterminate (spinning)
        if (relevantDownloads.Count > 1)
        {
            // Several running rows cannot share one percentage, so an indeterminate bar is shown
            // instead.
            NavigationService.SetTaskbarProgress(TaskbarItemProgressState.Indeterminate, 0.0);
            return;
        }

        var pending = relevantDownloads[0];

        // Single pending task without a measurable progress (indeterminate spinning bar)
        if (pending.IsIndeterminate)
        {
            NavigationService.SetTaskbarProgress(TaskbarItemProgressState.Indeterminate, 0.0);
            return;
        }

        // Single pending task with progress tracking
        if (pending.ProgressPercentage.HasValue)
        {
            NavigationService.SetTaskbarProgress(TaskbarItemProgressState.Normal, pending.ProgressPercentage.Value / 100.0);
        }
    }

    private string TranslateDownloadState(DownloadState state)
    {
        // Each known state maps to one translation key, and each case block declares its own text
        // variable.
        switch (state)
        {
            case DownloadState.AvailableUpdate:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusWaitingApproval", "interface", 100, out text);
                    return text;
                }
            case DownloadState.Pending:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusScheduling", "interface", 100, out text);
                    return text;
                }
            case DownloadState.Downloading:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusDownloading", "interface", 100, out text);
                    return text;
                }
            case DownloadState.Verified:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusDownloadSucceeded", "interface", 100, out text);
                    return text;
                }
            case DownloadState.Installing:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusInstalling", "interface", 100, out text);
                    return text;
                }
            case DownloadState.Installed:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusInstallationSucceeded", "interface", 100, out text);
                    return text;
                }
            case DownloadState.SkippedUpdate:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusApprovalCancelled", "interface", 100, out text);
                    return text;
                }
            case DownloadState.Failed:
                {
                    var text = string.Empty;
                    StringTranslatorCs.Translate("interface_downloadStatusApprovalCancelled", "interface", 100, out text);
                    return text;
                }
            default:
                // A state without a case shows its enum name untranslated.
                return state.ToString();
        }
    }

    private string FormatProgress(DownloadState state, string productName, PartialVersion currentVersion)
    {
        if (state == DownloadState.Downloading)
        {
            // Detailed progress is preferred. When the tracker returns none, the plain percentage
            // is used, and an unknown percentage shows as "0%".
            var detail = _progressTracker.GetDetailedProgress(productName, currentVersion);
            if (detail is not null)
            {
                var speed = FormatSpeed(detail.DownloadSpeed);
                var eta = FormatEta(detail.EstimatedTimeRemainingSeconds);
                // Example: 42% at 1572864 bytes per second with 200 seconds remaining gives "42% "
                // followed by the MB/s text for "1.5", then " ETA " and the minutes text for "3".
                return $"{detail.ProgressPercentage}% {speed} ETA {eta}";
            }
            else
            {
                var progress = _progressTracker.GetProgress(productName, currentVersion);
                if (progress.HasValue)
                    return $"{progress}%";
                return "0%";
            }
        }
        else if (state == DownloadState.Verified || state == DownloadState.AvailableUpdate)
        {
            // A waiting-for-approval row shows "100%" as well as a verified one.
            return "100%";
        }
        else if (state == DownloadState.Installing)
        {
            // Installing shows the translated status text instead of a percentage.
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_downloadStatusInstalling", "interface", 100, out text);
            return text;
        }
        else
        {
            // Pending, Failed and any other state show "0%".
            return "0%";
        }
    }

    private string FormatSpeed(double bytesPerSecond)
    {
        // Zero or negative speed returns the literal "never" rather than a translated string.
        if (bytesPerSecond <= 0)
            return "never";

        // Example: 512000 bytes per second is below 1048576, so it is formatted as 500.0 with the
        // KB/s template. 2097152 gives 2.0 with the MB/s template. F1 uses the current culture's
        // decimal separator.
        if (bytesPerSecond < 1024.0 * 1024.0)
        {
            double kbPerSec = bytesPerSecond / 1024.0;
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_downloadSpeedKbSec", "interface", 100, out text);
            return string.Format(text, kbPerSec.ToString("F1"));
        }
        else
        {
            double mbPerSec = bytesPerSecond / (1024.0 * 1024.0);
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_downloadSpeedMbSec", "interface", 100, out text);
            return string.Format(text, mbPerSec.ToString("F1"));
        }
    }

    private string FormatEta(double? seconds)
    {
        // Null, zero or negative estimates return the literal "never".
        if (seconds is null || seconds <= 0)
            return "never";

        // Values are truncated, not rounded. Example: 45.7 gives 45 seconds, 200 gives 3 minutes,
        // and 7300 gives 2 hours.
        if (seconds < 60)
        {
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_downloadEtaSeconds", "interface", 100, out text);
            return string.Format(text, ((int)seconds).ToString());
        }
        else if (seconds < 3600)
        {
            int mins = (int)(seconds / 60);
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_downloadEtaMinutes", "interface", 100, out text);
            return string.Format(text, mins.ToString());
        }
        else
        {
            int hours = (int)(seconds / 3600);
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_downloadEtaHours", "interface", 100, out text);
            return string.Format(text, hours.ToString());
        }
    }

    private string FormatLastChecked(DateTimeOffset lastChecked)
    {
        // A MinValue timestamp means no check has been recorded and shows the translated never
        // text.
        if (lastChecked == DateTimeOffset.MinValue)
            return GetNeverString();

        // Measured against local now. A timestamp in the future gives a negative span, which lands
        // in the "now" branch.
        var timeSince = DateTimeOffset.Now - lastChecked;
        if (timeSince.TotalSeconds < 1)
        {
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_lastCheckedNow", "interface", 100, out text);
            return text;
        }
        else if (timeSince.TotalMinutes < 1)
        {
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_lastCheckedSeconds", "interface", 100, out text);
            return string.Format(text, ((int)timeSince.TotalSeconds).ToString());
        }
        else if (timeSince.TotalHours < 1)
        {
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_lastCheckedMinutes", "interface", 100, out text);
            return string.Format(text, ((int)timeSince.TotalMinutes).ToString());
        }
        else
        {
            var text = string.Empty;
            StringTranslatorCs.Translate("interface_lastCheckedHours", "interface", 100, out text);
            return string.Format(text, ((int)timeSince.TotalHours).ToString());
        }
    }

    private string FormatReleaseDate(DateTimeOffset releaseDate)
    {
        // Delegates to the ToFormattedString extension, giving it the current time and the
        // translator.
        return releaseDate.ToFormattedString(DateTimeOffset.Now, StringTranslatorCs);
    }

    /// <summary>
    /// Returns true when the last failed check is more recent than the last successful check.
    /// Used to sort failed-first (is_last_failed_more_recent: lastFailed > lastChecked).
    /// </summary>
    private static bool IsLastFailedMoreRecent(DateTimeOffset lastChecked, DateTimeOffset lastFailed)
    {
        // Product never failed → not treated as failed more recently.
        if (lastFailed == default || lastFailed == DateTimeOffset.MinValue)
        {
            // A zero failure time stops here whatever lastChecked holds. Otherwise, for example, a
            // check at 10:00 and a failure at 10:05 gives true, while a failure at 09:55 gives
            // false.
            return false;
        }
        // Failed but never successfully checked, or failed after the last successful check.
        return lastChecked == default || lastChecked == DateTimeOffset.MinValue || lastFailed > lastChecked;
    }

    private string GetSucceededTooltip(DateTimeOffset lastChecked)
    {
        // Always formatted in local time with the en-US culture, not the user's culture. The text
        // is replaced by the never string when no check is recorded.
        string timeText = lastChecked.ToLocalTime().ToString(System.Globalization.CultureInfo.GetCultureInfo("en-us"));
        if (lastChecked == default || lastChecked == DateTimeOffset.MinValue)
            timeText = GetNeverString();
        var prefix = string.Empty;
        StringTranslatorCs.Translate("interface_lastCheckedSucceededPrefix", "interface", 100, out prefix);
        // The translated prefix is a format template whose {0} receives the time text.
        return string.Format(prefix, timeText);
    }

    private string GetFailedTooltip(DateTimeOffset lastFailed)
    {
        // A product that never failed gets an empty tooltip instead of a never text.
        if (lastFailed == default || lastFailed == DateTimeOffset.MinValue)
            return string.Empty;
        string timeText = lastFailed.ToLocalTime().ToString(System.Globalization.CultureInfo.GetCultureInfo("en-us"));
        var prefix = string.Empty;
        StringTranslatorCs.Translate("interface_lastCheckedFailedPrefix", "interface", 100, out prefix);
        return string.Format(prefix, timeText);
    }

    private string GetNeverString()
    {
        var text = string.Empty;
        // Shared by the last-checked column and the success tooltip, so both show the same
        // wording.
        StringTranslatorCs.Translate("interface_neverCheckedText", "interface", 100, out text);
        return text;
    }

    /// <summary>
    /// Starts the 2-second auto-refresh timer when the page becomes active.
    /// </summary>
    public override void OnPageActivated()
    {
        // The first timer refresh comes two seconds after activation; this method does not refresh
        // immediately.
        StartAutoRefresh();
    }

    /// <summary>
    /// Stops the 2-second auto-refresh timer when the page becomes inactive.
    /// </summary>
    public override void OnPageDeactivated()
    {
        // After this call, no automatic refresh runs until the page is activated again.
        StopAutoRefresh();
    }

    /// <summary>
    /// Starts the 2-second auto-refresh timer.
    /// </summary>
    private void StartAutoRefresh()
    {
        // Guards against creating a second timer, and a second subscription, when activation is
        // reported twice.
        if (_autoRefreshTimer is not null)
            return;

        // A DispatcherTimer created on the UI thread raises Tick on that thread, which the
        // collection updates require.
        _autoRefreshTimer = new DispatcherTimer
        {
            Interval = TimeSpan.FromMilliseconds(2000),
        };
        _autoRefreshTimer.Tick += AutoRefreshTick;
        _autoRefreshTimer.Start();
    }

    /// <summary>
    /// Stops the auto-refresh timer (releases timer and event subscription).
    /// </summary>
    private void StopAutoRefresh()
    {
        if (_autoRefreshTimer is not null)
        {
            _autoRefreshTimer.Stop();
            // Unsubscribing keeps the discarded timer from holding a reference to this view model.
            _autoRefreshTimer.Tick -= AutoRefreshTick;
            // Clearing the field lets the next StartAutoRefresh create a fresh timer.
            _autoRefreshTimer = null;
        }
    }
}
