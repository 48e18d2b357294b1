/*
 * View model for the license manager page. UpdateLicenseList does the central work: depending on
 * ListType it reads licenses from the Cryptlex service or from every LicenseUtilityManagerCs
 * service, wraps each one in a list item type chosen by GenerateLicenseListItem, and replaces
 * LicenseList. Commands and the named user methods call it after a change succeeds. Connection
 * state is cached in isOnline and read again only after RefreshConnectionStatus clears it.
 * Changing ListType reloads the list and, through the PropertyChanged handler, re-applies the
 * template selectors of two content controls of the page. The MWF interval command runs on a
 * worker task and reports its progress through mwfFilterProperties.
 */
using Welvidex.Protection.Managed;
using Microsoft.Win32;
using resourcesGui;
using resourcesGui.Navigator;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace LicenseUtility.GUI
{
    public class LicenseManagerPageDataContext : NavigatorPageDataContext
    {
        #region Properties declaration

        public override string Title
        {
            get
            {
                return NavigatorDataContext.Translator.Translate(TranslatableStringIds.LicenseManager_Id, "License Manager");
            }
        }

        public override bool IsFullBanner => true;

        /// <summary>
        /// Exposes the search state object created in the constructor; it is null until the
        /// constructor's last line runs.
        /// </summary>
        public MWFFilterProperties MWFFilterProperties => mwfFilterProperties;

        private LicenseListType listType;
        /// <summary>
        /// Selects which licenses the page shows. On a real change it reloads the list first, then
        /// clears the MWF search message, then notifies bindings. The ListType notification also
        /// reaches OnAnyPropertyChanged, which re-applies the template selectors. Setting the same
        /// value does nothing.
        /// </summary>
        public LicenseListType ListType
        {
            get => listType;
            set
            {
                if (listType != value)
                {
                    // Must be stored before UpdateLicenseList, which switches on this field rather
                    // than taking a parameter.
                    listType = value;

                    UpdateLicenseList();

                    mwfFilterProperties.SearchLicenseInfo = String.Empty;

                    FirePropertiesChanged("ListType", "StrLicensesTitle", "SearchLicenseInfo");
                }
            }
        }

        private ObservableCollection<LicenseListItem> licenseList;
        /// <summary>
        /// Replaced as a whole by UpdateLicenseList rather than edited in place, so bindings are
        /// told about a new collection; its items are new objects, different from any item held
        /// earlier, such as SelectedLicense.
        /// </summary>
        public ObservableCollection<LicenseListItem> LicenseList
        {
            get => licenseList;
            set
            {
                licenseList = value;

                FirePropertyChanged("LicenseList");
            }
        }

        private LicenseListItem selectedLicense;
        public LicenseListItem SelectedLicense
        {
            get => selectedLicense;
            set
            {
                selectedLicense = value;

                FirePropertyChanged("SelectedLicense");
            }
        }

        /// <summary>
        /// Resolved from the navigator on every access; callers treat a null result as having no
        /// Cryptlex service and skip their work.
        /// </summary>
        public CryptlexLicenseUtilityManagerCs CryptlexService
        {
            get => NavigatorDataContext.GetService<CryptlexLicenseUtilityManagerCs>();
        }

        /// <summary>
        /// Opens the offline deactivation page as a child navigator for the clicked item.
        /// Parameters that are not list items are ignored, and so are QLM items. The list is
        /// reloaded only when the child navigator returns true; false or null leaves the list
        /// unchanged.
        /// </summary>
        public ICommand DeactivateLicenseOfflineCommand => new MVVMCommand((parameter) =>
        {
            if (!(parameter is LicenseListItem licenseListItem))
                return;

            if (parameter is QlmLicenseListItem)
                return;

            if (NavigatorDataContext.ShowChildNavigator(new OfflineDeactivationPageGenerator(licenseListItem), out var _) == true)
            {
                UpdateLicenseList();
            }
        });

        public ICommand DeactivateLicenseOnlineCommand => new MVVMCommand(DeactivateLicenseClicked);

        public ICommand BackCommand => new MVVMCommand((parameter) => 
        {
            NavigatorDataContext.GoBack();
        });

        public ICommand RefreshConnectionStatusCommand => new MVVMCommand((parameter) =>
        {
            RefreshConnectionStatus();
        });

        /// <summary>
        /// Calls Refresh, which acts according to the current ListType rather than always reloading
        /// cloud floating licenses.
        /// </summary>
        public ICommand RefreshActiveCloudFloatingCommand => new MVVMCommand((parameter) =>
        {
            Refresh();
        });

        /// <summary>
        /// Signs the named user out on all devices through the Cryptlex service. With no service it
        /// does nothing. When offline it shows a message and stops. Otherwise it asks for
        /// confirmation, quoting the flush interval, and reloads the list on success.
        /// </summary>
        public ICommand SignOutOfAllDevicesCommand => new MVVMCommand((parameter) =>
        {
            var service = CryptlexService;

            if (service is null)
                return;

            if (service.IsOffline())
            {
                string offMsgCont = NavigatorDataContext.Translator.Translate(TranslatableStringIds.CryptlexCannotSignInOffline_Id, "Sign-in or sign-out is not possible while offline.");
                MessageBox.Show(offMsgCont, String.Empty, MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }
            
            // Default shown when the service supplies no interval; GetFlushDevicesInterval takes
            // it by reference and may overwrite it.
            int flushDevicesIntervalInDays = 90;
            service.GetFlushDevicesInterval(ref flushDevicesIntervalInDays);

            string msgCont = string.Format(NavigatorDataContext.Translator.Translate(TranslatableStringIds.CryptlexConfirmSignOutOfAllDevices_Id, "You can only perform this action once every {0} days. Are you sure you want to continue?"), flushDevicesIntervalInDays);
            // Only an explicit No aborts; Yes goes on to the flush.
            if (MessageBox.Show(msgCont, String.Empty, MessageBoxButton.YesNo, MessageBoxImage.Exclamation) == MessageBoxResult.No)
                return;

            // FlushAllDevices reports back through both references, so the failure message shows
            // the values the service returned; for example, 90 and 37 give "once every 90 days. 37
            // days remain".
            int daysUntilNextFlush = 0;
            if (!service.FlushAllDevices(ref flushDevicesIntervalInDays, ref daysUntilNextFlush))
            {
                msgCont = string.Format(NavigatorDataContext.Translator.Translate(TranslatableStringIds.CryptlexSignOutFromAllDevicesFailedWithFlushInterval_Id, "Sign out from all devices failed. You can only do this once every {0} days. {1} days remain until you can try again."), flushDevicesIntervalInDays, daysUntilNextFlush);
                MessageBox.Show(msgCont, StrError, MessageBoxButton.OK, MessageBoxImage.Hand);
                return;
            }

            UpdateLicenseList();
        });

        /// <summary>
        /// Saves the MWF year range for the current user in the registry, then asks the QLM manager
        /// to apply it. IsSearchingForMWFLicenses is set on the calling thread before the task
        /// starts. The task clears it before each return and again at its end.
        /// </summary>
        public ICommand ApplyMWFLicensesInterval => new MVVMCommand((parameter) =>
        {
            mwfFilterProperties.IsSearchingForMWFLicenses = true;

            Task.Run(() => 
            {
                // Both bounds are required; if either is empty, the search ends with the fetch
                // error message and nothing is written.
                if (string.IsNullOrEmpty(mwfFilterProperties.MinYearMWFLicenses) || string.IsNullOrEmpty(mwfFilterProperties.MaxYearMWFLicenses))
                {
                    mwfFilterProperties.SearchLicenseInfo = mwfFilterProperties.StrFetchErrorAdditionalMWFLicenses;
                    mwfFilterProperties.IsSearchingForMWFLicenses = false;
                    return;
                }

                try
                {
                    var registryKey = Registry.CurrentUser;
                    // Opens the key for writing, or creates it when it does not exist yet;
                    // SetValue below needs write access.
                    using var subKey = registryKey.OpenSubKey(@"Software\Welvidex\License Manager", true)
                        ?? registryKey.CreateSubKey(@"Software\Welvidex\License Manager");

                    if (subKey is null)
                    {
                        mwfFilterProperties.SearchLicenseInfo = mwfFilterProperties.StrFetchErrorAdditionalMWFLicenses;
                        mwfFilterProperties.IsSearchingForMWFLicenses = false;
                        return;
                    }

                    subKey.SetValue("minYearMWFLicense", mwfFilterProperties.MinYearMWFLicenses);
                    subKey.SetValue("maxYearMWFLicense", mwfFilterProperties.MaxYearMWFLicenses);
                }
                catch (Exception)
                {
                    mwfFilterProperties.SearchLicenseInfo = mwfFilterProperties.StrFetchErrorAdditionalMWFLicenses;
                    mwfFilterProperties.IsSearchingForMWFLicenses = false;
                    return;
                }

                // A missing QLM manager counts as no new license found; the list is still
                // reloaded.
                QlmLicenseUtilityManagerCs? qlmManager = NavigatorDataContext.GetService<QlmLicenseUtilityManagerCs>();

                bool foundNewLicense = false;

                if (qlmManager is not null)
                {
                    foundNewLicense = qlmManager.ApplyMWFInterval();
                }

                UpdateLicenseList();

                // Each outcome sets its own message in mwfFilterProperties, and the busy flag is
                // cleared only after the message is set.
                if (foundNewLicense)
                {
                    mwfFilterProperties.SearchLicenseInfo = mwfFilterProperties.StrAdditionalMWFLicensesFound;
                }
                else
                {
                    mwfFilterProperties.SearchLicenseInfo = mwfFilterProperties.StrNoAdditionalMWFLicensesFound;
                }

                mwfFilterProperties.IsSearchingForMWFLicenses = false;
            });

        });

        /// <summary>
        /// Cached connection state; null means it has not been read yet. The first IsOnline read
        /// fills it, and only RefreshConnectionStatus clears it again.
        /// </summary>
        private bool? isOnline = null;
        public bool IsOnline
        {
            get
            {
                // With no Cryptlex service the comparison is null != true, which is true, so the
                // page reports online; only an explicit true from IsOffline gives offline.
                isOnline ??= CryptlexService?.IsOffline() != true;
                return isOnline ?? true;
            }
        }

        public string StrConnectionStatus
        {
            get
            {
                if (IsOnline)
                    return NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrConnectionStatusOnline_Id, "Online");

                // When offline with grace time left, the text shows whole days, truncated by
                // TimeSpan.Days: 259200 seconds gives 3 days and 172799 seconds gives 1 day. With
                // no service, or with zero or negative seconds, the plain Offline text is shown.
                var remainingOfflineSeconds = CryptlexService?.GetNamedUserGraceSeconds() ?? 0;
                if (remainingOfflineSeconds > 0)
                {
                    TimeSpan remainingOfflineTimespan = TimeSpan.FromSeconds(remainingOfflineSeconds);
                    return string.Format(NavigatorDataContext.Translator.Translate(TranslatableStringIds.OfflineAccessRemainingTime_Id, "Offline Access: You have {0} days remaining."), remainingOfflineTimespan.Days);
                }

                return NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrConnectionStatusOffline_Id, "Offline");
            }
        }

        /// <summary>
        /// Recomputed on each read but based on the cached IsOnline, so it changes only after
        /// RefreshConnectionStatus clears the cache and raises its change.
        /// </summary>
        public Brush ConnectionStatusColor => IsOnline ? Brushes.Green : Brushes.Red;

        public string StrClickToRefresh => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrClickToRefresh_Id, "Click here to refresh connection status.");

        public string StrSignOutOfAllDevices => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignOutOfAllDevicesPluralName_Id, "Sign out of all devices");

        /// <summary>
        /// Uses the interval only when the service call returns true; a missing service or a false
        /// result falls back to the plain sign-out label without a day count.
        /// </summary>
        public string StrSignOutOfAllDevicesToolip
        {
            get 
            {
                int flushDevicesInterval = 90;

                if (CryptlexService?.GetFlushDevicesInterval(ref flushDevicesInterval) == true)
                {
                    return string.Format(NavigatorDataContext.Translator.Translate(TranslatableStringIds.ToolTipCryptlexSignOutAllDevices_Id, "Click here to sign out from all devices. You can do this only once every {0} days."), flushDevicesInterval);
                }

                return StrSignOutOfAllDevices;
            }
        }

        public string StrLicensesTitle
        {
            get
            {
                // NamedUser and CloudFloating get the available title; every other value gets the
                // active title.
                return ListType switch
                {
                    LicenseListType.NamedUser or LicenseListType.CloudFloating => NavigatorDataContext.Translator.Translate(TranslatableStringIds.AvailableLicenses_Id, "Available Licenses"),
                    _ => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActiveLicenses_Id, "Active Licenses"),
                };
            }
        }

        public string StrActivateOnline => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivateOnline_Id, "Online Activation");

        public string StrProductName => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ProductName_Id, "Product Name");

        public string StrSerialNumber => NavigatorDataContext.Translator.Translate(TranslatableStringIds.SerialNumber_Id, "Serial Number");

        public string StrActivationKey => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivationCode_Id, "Activation Code");

        public string StrType => NavigatorDataContext.Translator.Translate(TranslatableStringIds.Type_Id, "Type");

        public string StrDaysLeft => NavigatorDataContext.Translator.Translate(TranslatableStringIds.DaysLeft_Id, "Days Left");

        public string StrExpirationDate => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ExpirationDate_Id, "Expiration Date");

        public string StrActivateOffline => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivateOffline_Id, "Offline Activation");

        public string StrOfflineDeactivation => NavigatorDataContext.Translator.Translate(TranslatableStringIds.OfflineDeactivation_Id, "Offline Deactivation");

        public string StrReturn => NavigatorDataContext.Translator.Translate(TranslatableStringIds.OfflineDeactivateReturn_Id, "Return");

        public string StrOnlineDeactivation => NavigatorDataContext.Translator.Translate(TranslatableStringIds.OnlineDeactivate_Id, "Online Deactivation");

        public string StrLicenseDeactivationConfirmation => NavigatorDataContext.Translator.Translate(TranslatableStringIds.LicenseDeactivationConfirmation_Id, "Are you sure you want this license deactivated?");

        public string StrLicenseReleaseConfirmation => NavigatorDataContext.Translator.Translate(TranslatableStringIds.LicenseReleaseConfirmation_Id, "Are you sure you want to release this license?");

        public string StrActivationFailed => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivationFailed_Id, "Activation failed!");

        public string StrDeactivationFailed => NavigatorDataContext.Translator.Translate(TranslatableStringIds.DeactivationFailed_Id, "Deactivation failed!");

        public string StrActivationFailedFollowingError => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActivationFailedFollowingError_Id, "Activation failed with the following error:");

        public string StrDeactivationFailedFollowingError => NavigatorDataContext.Translator.Translate(TranslatableStringIds.DeactivationFailedFollowingError_Id, "Deactivation failed with the following error:");

        public string StrWarning => NavigatorDataContext.Translator.Translate(TranslatableStringIds.Warning_Id, "Warning");

        public string StrError => NavigatorDataContext.Translator.Translate(TranslatableStringIds.Error_Id, "Error");

        public string StrActive => NavigatorDataContext.Translator.Translate(TranslatableStringIds.Active_Id, "Active");

        public string StrStandaloneLicenses => NavigatorDataContext.Translator.Translate(TranslatableStringIds.LicensesStandalone_Id, "Standalone Licenses");

        public string StrNamedUserLicenses => NavigatorDataContext.Translator.Translate(TranslatableStringIds.LicensesByNamedUser_Id, "Named User Licenses");

        public string StrCloudFloatingLicenses => NavigatorDataContext.Translator.Translate(TranslatableStringIds.LicensesByCloudFloating_Id, "Cloud Floating Licenses");

        public string StrRefreshLicenseStateToolTip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.RefreshLicenseStateToolTip_Id, "Refresh license state.");

        public string StrReturnToolTip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ReturnLicenseToolTip_Id, "Return the license from this computer.\n\nActive licenses(in use by an open application) cannot be returned and the button will be disabled. The returned license can be activated again on this or another computer.");

        public string StrActiveLicenseToolTip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.ActiveLicenseToolTip_Id, "Indicates whether the license is currently in use by an open application.\n\nChecked: Active license - a seat is currently occupied from the pool. Unchecked: Inactive license which can be returned. No seat is occupied from the pool - the license will automatically get checked out from the pool at the next application launch. Only return the license if you no longer wish to use it on this computer.");

        public string StrUseHere => NavigatorDataContext.Translator.Translate(TranslatableStringIds.UseHere_Id, "Use Here");

        public string StrUserHereTooltip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.UseHereTooltip_Id, "Check this to allow the license to be automatically activated on this device.\n\nUncheck this if you want the license seat to remain available for another device, for the same named user account.");

        /// <summary>
        /// Puts a marker in front of the base class's back label.
        /// </summary>
        public override string StrBack { get => "<<< " + base.StrBack; }

        #endregion Properties

        /// <summary>
        /// Loads the list for the initial listType value, then subscribes to its own
        /// PropertyChanged, and last creates mwfFilterProperties with a reference to this context.
        /// </summary>
        public LicenseManagerPageDataContext(NavigatorDataContext navigatorDataContext, UserControl parentControl) : base(navigatorDataContext, parentControl)
        {
            UpdateLicenseList();

            PropertyChanged += OnAnyPropertyChanged;

            mwfFilterProperties = new(this);
        }

        private void OnAnyPropertyChanged(object? sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(ListType))
            {
                RefreshContentTemplateSelector();
            }
        }

        /// <summary>
        /// WPF does not count assigning the same value to a dependency property as a change, so the
        /// selector is set to null first; putting it back makes each control choose a template
        /// again for the new ListType.
        /// </summary>
        private void RefreshContentTemplateSelector()
        {
            foreach (var control in GetContentControls())
            {
                var originalTemplateSelector = control.ContentTemplateSelector;

                control.ContentTemplateSelector = null;
                control.ContentTemplateSelector = originalTemplateSelector;
            }
        }

        /// <summary>
        /// Yields nothing when the parent is not a LicenseManagerPageControl, and then the template
        /// refresh does nothing; otherwise it yields the header and list view content controls
        /// named in that control.
        /// </summary>
        private IEnumerable<ContentControl> GetContentControls()
        {
            if (ParentControl is not LicenseManagerPageControl parentControl)
                yield break;

            yield return parentControl.headerContentControl;
            yield return parentControl.listViewContentControl;
        }

        #region Events

        private MWFFilterProperties mwfFilterProperties;

        /// <summary>
        /// Rebuilds the list from the providers chosen by listType and publishes it through
        /// LicenseList, which raises the change notification. NamedUser reads only the Cryptlex
        /// service; CloudFloating and every other value read all LicenseUtilityManagerCs services.
        /// A missing Cryptlex service, or a null or empty cloud floating result, adds nothing, so
        /// the list can end up empty.
        /// </summary>
        private void UpdateLicenseList()
        {
            List<LicenseListItem> listItems = new();

            switch (listType)
            {
                case LicenseListType.NamedUser:

                    var namedUserLicenses = CryptlexService?.GetNamedUserLicenses();

                    if (namedUserLicenses != null)
                        listItems.AddRange(namedUserLicenses.Select(GenerateLicenseListItem));
                    break;

                case LicenseListType.CloudFloating:

                    var utilities = NavigatorDataContext.GetServices<LicenseUtilityManagerCs>();

                    foreach (var utility in utilities)
                    {
                        var cloudFloatingLicenses = utility.GetCloudFloatingLicenses();
                        if (cloudFloatingLicenses is not null && cloudFloatingLicenses.Count > 0)
                            listItems.AddRange(cloudFloatingLicenses.Select(GenerateLicenseListItem));
                    }
                    break;

                default:

                    var utilitiesList = NavigatorDataContext.GetServices<LicenseUtilityManagerCs>();

                    foreach (var utility in utilitiesList)
                        listItems.AddRange(utility.GetAllActiveLicenses().Select(GenerateLicenseListItem));

                    break;
            }

            // Copies the items into a new ObservableCollection through the property setter, so
            // bindings see one replacement of the whole list.
            LicenseList = [.. listItems];
        }

        /// <summary>
        /// The order of the checks decides the item type: named user first, then cloud floating
        /// (including Welroza licenses flagged cloudFloating), then QLM, and otherwise a plain
        /// item. A Welroza license without the flag therefore becomes a plain LicenseListItem. Only
        /// named user items receive this context.
        /// </summary>
        private LicenseListItem GenerateLicenseListItem(LicenseDataCs license)
        {
            if (license is NamedUserLicenseDataCs namedUserLicense)
                return new NamedUserLicenseListItem(NavigatorDataContext.Translator, namedUserLicense, this);

            if (license is CloudFloatingLicenseDataCs || (license is WelrozaLicenseDataCs welrozaLicenseDataCs && welrozaLicenseDataCs.cloudFloating))
                return new CloudFloatingLicenseListItem(NavigatorDataContext.Translator, license);

            if (license is QlmLicenseDataCs qlmLicense)
                return new QlmLicenseListItem(NavigatorDataContext.Translator, qlmLicense);

            return new LicenseListItem(NavigatorDataContext.Translator, license);
        }

        /// <summary>
        /// Turning a license off first deactivates it; if that fails, the method returns false and
        /// the active flag is not changed. Turning a license on only sets the flag. Once the flag
        /// is set, the list is reloaded and true is returned, even when no Cryptlex service exists.
        /// </summary>
        public bool SetNamedUserLicenseActive(NamedUserLicenseListItem? item, bool active)
        {
            if (!active)
            {
                if (!DeactivateNamedUserLicense(item))
                    return false;
            }

            CryptlexService?.SetLicenseActive(item?.ActivationKey, active);
            UpdateLicenseList();

            return true;
        }

        /// <summary>
        /// Returns false without any call when ProductId is null or empty. A missing service gives
        /// null, which is returned as false without a message; only an explicit false from the
        /// service shows the error box.
        /// </summary>
        public bool ActivateNamedUserLicense(NamedUserLicenseListItem? namedUserLicenseItem)
        {
            if (!string.IsNullOrEmpty(namedUserLicenseItem?.ProductId))
            {
                var errorMessage = string.Empty;

                var activationSuccess = CryptlexService?.ActivateNamedUserLicense(namedUserLicenseItem.ProductId, ref errorMessage);

                if (activationSuccess is false)
                    ShowActivationFailureMessage(errorMessage);

                return activationSuccess ?? false;
            }

            return false;    
        }

        /// <summary>
        /// Follows the same rules as ActivateNamedUserLicense, using the deactivation call and its
        /// failure message.
        /// </summary>
        public bool DeactivateNamedUserLicense(NamedUserLicenseListItem? namedUserLicenseItem)
        {
            if (!string.IsNullOrEmpty(namedUserLicenseItem?.ProductId))
            {
                var errorMessage = string.Empty;

                var deactivationSuccess = CryptlexService?.DeactivateNamedUserLicense(namedUserLicenseItem.ProductId, ref errorMessage);

                if (deactivationSuccess is false)
                    ShowDeactivationFailureMessage(errorMessage);

                return deactivationSuccess ?? false;
            }

            return false;
        }

        /// <summary>
        /// Puts the service's error text on a new line after the translated prefix; null, empty or
        /// whitespace text falls back to the short failure message.
        /// </summary>
        private void ShowActivationFailureMessage(string? errorMessage)
        {
            var message = !string.IsNullOrWhiteSpace(errorMessage)
                ? StrActivationFailedFollowingError + Environment.NewLine + errorMessage
                : StrActivationFailed;

            MessageBox.Show(message, StrError, MessageBoxButton.OK, MessageBoxImage.Hand);
        }

        /// <summary>
        /// Same rule as the activation message. In DeactivateLicenseClicked, errorMessage is still
        /// empty when no provider matched, so the short text is shown.
        /// </summary>
        private void ShowDeactivationFailureMessage(string? errorMessage)
        {
            var message = !string.IsNullOrWhiteSpace(errorMessage)
                ? StrDeactivationFailedFollowingError + Environment.NewLine + errorMessage
                : StrDeactivationFailed;

            MessageBox.Show(message, StrError, MessageBoxButton.OK, MessageBoxImage.Hand);
        }

        /// <summary>
        /// Reached from F5 and from the refresh command. NamedUser queries the Cryptlex service and
        /// the connection state again, CloudFloating only reloads the list, and any other list type
        /// is left as it is.
        /// </summary>
        public void Refresh()
        {
            switch (listType)
            {
                case LicenseListType.NamedUser:
                    {
                        RefreshConnectionStatus();
                        break;
                    }
                case LicenseListType.CloudFloating:
                    {
                        UpdateLicenseList();
                        break;
                    }
            }
        }

        /// <summary>
        /// service.Refresh runs before the reload, so the list is built after the service has
        /// refreshed. Clearing isOnline makes the next IsOnline read ask the service again, and the
        /// three notifications make bindings do that read. With no service, nothing happens and the
        /// cached state stays.
        /// </summary>
        private void RefreshConnectionStatus()
        {
            var service = CryptlexService;

            if (service is null)
                return;

            service.Refresh();

            UpdateLicenseList();

            isOnline = null;
            FirePropertiesChanged(nameof(IsOnline), nameof(StrConnectionStatus), nameof(ConnectionStatusColor));
        }

        /// <summary>
        /// Asks for confirmation, then deactivates through the first provider flag that is set,
        /// checked in the order Flex, Cryptlex, QLM, Welroza. Flex uses the activation key;
        /// Cryptlex and Welroza use the product id; QLM uses the product id, major, minor and key.
        /// If no flag is set, the QLM or Welroza service is missing, or a QLM-flagged item is not a
        /// QlmLicenseListItem, deactivationSuccess stays false and the failure message is shown.
        /// </summary>
        private void DeactivateLicenseClicked(Object parameter)
        {
            if (!(parameter is LicenseListItem item))
                return;

            // Cloud floating items get the release confirmation text; every other item gets the
            // deactivation text.
            string msg = parameter is CloudFloatingLicenseListItem
               ? StrLicenseReleaseConfirmation
               : StrLicenseDeactivationConfirmation;

            MessageBoxResult result = MessageBox.Show(msg, StrWarning, MessageBoxButton.OKCancel, MessageBoxImage.Exclamation);
            // Cancel, or closing the box, returns without touching the license.
            if (result != MessageBoxResult.OK)
                return;

            var errorMessage = string.Empty;
            var deactivationSuccess = false;

            if (item.IsFlex)
            {
                FlexLicenseUtilityManagerCs flexService = NavigatorDataContext.GetService<FlexLicenseUtilityManagerCs>();
                deactivationSuccess = flexService.DeactivateOnline(item.ActivationKey, ref errorMessage);
            }
            else if (item.IsCryptlex)
            {
                CryptlexLicenseUtilityManagerCs cryptlexService = NavigatorDataContext.GetService<CryptlexLicenseUtilityManagerCs>();
                
                deactivationSuccess = cryptlexService.Deactivate(item.ProductId, ref errorMessage);
            }
            else if (item.IsQlm)
            {
                QlmLicenseUtilityManagerCs qlmService = NavigatorDataContext.GetService<QlmLicenseUtilityManagerCs>();

                if (qlmService is not null)
                {
                    if(item is QlmLicenseListItem qlmLicenseListItem)
                        deactivationSuccess = qlmService.Deactivate(qlmLicenseListItem.ProductId, qlmLicenseListItem.Major, qlmLicenseListItem.Minor, qlmLicenseListItem.ActivationKey, ref errorMessage);
                }
            }
            else if (item.IsWelroza)
            {
                WelrozaLicenseUtilityManagerCs welrozaService = NavigatorDataContext.GetService<WelrozaLicenseUtilityManagerCs>();

                if (welrozaService is not null)
                {
                    deactivationSuccess = welrozaService.Deactivate(item.ProductId, ref errorMessage);
                }
            }

            // Only success reloads the list; after a failure the list keeps its current items.
            if (deactivationSuccess)
            {
                UpdateLicenseList();
            }
            else
            {
                ShowDeactivationFailureMessage(errorMessage);
            }
        }

        #endregion Events
    }
}
