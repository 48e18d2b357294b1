/*
 * Backs the home page with commands that open child navigators for online, offline and
 * license-server activation, open the license manager page, and sign in or out through the
 * CryptlexLicenseUtilityManagerCs service. The authentication properties keep no state of their
 * own: each get queries that service again. RefreshAuthenticationUI raises change notifications so
 * bound views re-read them after a sign-in attempt, after a sign-out and each time the page is
 * displayed. The remaining string properties return translated labels and tooltips with English
 * fallback text.
 */
using System;
using System.Linq;
using System.Text;
using resourcesGui.Navigator;
using System.Windows;
using resourcesGui;
using System.Windows.Input;
using Welvidex.Protection.Managed;

namespace LicenseUtility.GUI
{
  /// <summary>
  /// Management context for the home page
  /// </summary>
  public class HomePageDataContext : NavigatorPageDataContext
  {
    public override string Title
    {
      get
      {
        return NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrNavigatorHomePageTitle, "Home");
      }
    }

    public override bool IsFullBanner
    {
      get
      {
        return true;
      }
    }

    /// <summary>
    /// Overridden to report false, so the navigator is told this page has no back step.
    /// </summary>
    public override bool CanGoBack
    {
      get
      {
        return false;
      }
    }

    /// <summary>
    /// Each get builds a new command; running it opens a child navigator fed by the online
    /// activation page generator and discards the window that ShowChildNavigator hands back.
    /// </summary>
    public ICommand ActivateOnlineLicenseCommand
    {
      get
      {
        return new MVVMCommand(parameter => NavigatorDataContext.ShowChildNavigator(new OnlineActivationPageGenerator(), out NavigatorWindow _));
      }
    }

    public ICommand ConnectToLicenseServerCommand
    {
      get
      {
        return new MVVMCommand(parameter => NavigatorDataContext.ShowChildNavigator(new ConnectToLicenseServerPageGenerator(), out NavigatorWindow _));
      }
    }

    /// <summary>
    /// One command serves both directions: SignIn checks the current state and either signs out or
    /// starts a sign-in.
    /// </summary>
    public ICommand NamedUserCommand
    {
      get
      {
        return new MVVMCommand(p => SignIn(p));
      }
    }

    public ICommand ActivateOfflineLicenseCommand
    {
      get
      {
        return new MVVMCommand(parameter => NavigatorDataContext.ShowChildNavigator(new OfflineActivationPageGenerator(), out NavigatorWindow _));
      }
    }

    public ICommand LicenseManagerCommand
    {
      get
      {
        // Unlike the activation commands, this opens the license manager as a page inside the
        // current navigator rather than in a child navigator.
        return new MVVMCommand(parameter => NavigatorDataContext.OpenPage(new LicenseManagerPageControl(NavigatorDataContext)));
      }
    }

    /// <summary>
    /// Looked up from the navigator on every access and may be null, which is why the members below
    /// guard it with ?. and fall back to false or an empty string.
    /// </summary>
    public CryptlexLicenseUtilityManagerCs CryptlexManager => NavigatorDataContext.GetService<CryptlexLicenseUtilityManagerCs>();

    public bool IsAuthenticated => CryptlexManager?.IsAuthenticated() ?? false;

    public bool IsOffline => CryptlexManager?.IsOffline() ?? false;

    /// <summary>
    /// True only when GetExistingUser succeeds and fills in a name that is not null, empty or
    /// whitespace.
    /// </summary>
    public bool HasExistingUser
    {
      get
      {
        string existingUserName = System.String.Empty;
        // With no service the call yields null, and null != true holds, so a missing service
        // counts as no stored user.
        if (CryptlexManager?.GetExistingUser(ref existingUserName) != true)
        {
          return false;
        }

        return !System.String.IsNullOrWhiteSpace(existingUserName);
      }
    }

    /// <summary>
    /// Prefers the authenticated user name, then a stored user, and returns an empty string when
    /// there is no service or neither source has a name; it never returns null.
    /// </summary>
    public string AuthenticatedUsername
    {
      get
      {
        // Read once into a local so the checks below all use the same service lookup.
        CryptlexLicenseUtilityManagerCs cryptlexManagerCs = CryptlexManager;
        if (cryptlexManagerCs is null)
        {
          return System.String.Empty;
        }

        if (cryptlexManagerCs.IsAuthenticated())
        {
          return cryptlexManagerCs.GetAuthenticatedUserName() ?? System.String.Empty;
        }

        string existingUserName = System.String.Empty;
        if (cryptlexManagerCs.GetExistingUser(ref existingUserName))
        {
          return existingUserName ?? System.String.Empty;
        }

        return System.String.Empty;
      }
    }

    public string StrActivateALicense => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrActivateALicense, "ACTIVATE A LICENSE");
    public string StrHaveALicense => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrHaveALicense, "Have a license key to activate?");
    public string StrOnline => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrOnline, "Online");
    public string StrInternetRequired => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrInternetRequired, "(Internet access required)");

    public string StrConnectToLicenceServer => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrConnectToLicenseServer, "CONNECT TO A LICENSE SERVER");
    public string StrWantToConnectToServer => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrWantToConnectToServer, "Want to connect to a licence server?");
    public string StrLocalNetworkAccess => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrLocalNetworkAccess, "Local Network Access");
    public string StrHostNameRequired => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrHostNameRequired, "(Server host name required)");

    public string StrDeactivateOnline => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrDeactivateOnline, "Offline Licensing");
    public string StrLicenseManager => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrLicenseManager, "License Manager");
    public string StrUseOfflineLicensing => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrUseOfflineLicensing, "Use an offline license if connection to the internet is not available");

    public string StrSignOut => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignOut, "Sign Out");
    public string StrSignedOutSuccessfully => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignedOutSuccessfully, "Signed Out Successfully!");
    public string StrSignOutFailed => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignOutFailed, "Sign out failed!");
    public string StrSignInOutWhileOffline => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignInOutWhileOffline, "Sign-in or sign-out is not possible while offline.");

    public string StrNamedUser
    {
      get
      {
        // The label reads Sign In only when the user is neither authenticated nor stored; either
        // one switches it to the sign-out text, matching the branch SignIn takes.
        if (!IsAuthenticated && !HasExistingUser)
        {
          return NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrNamedUser, "Sign In");
        }

        return NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignOut, "Sign out");
      }
    }
    public string StrSignedInSuccessfully => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignedInSuccessfully, "Signed in successfully!");
    public string StrAuthentication => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrAuthentication, "Authentication");
    public string StrSignInWarning => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrSignInWarning, "You are signed in, but no named user license is currently assigned to your WELVIDEX Advantage account.\r\n\r\nContinuing without a license may cause the system to periodically attempt to validate your access while you remain signed in.\r\n\r\nYou can continue and click OK if you expect a named user license to be assigned soon, or Cancel and sign in later.");
    public string StrInternetConnectionRequired => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrInternetConnectionRequired, "Internet connection required");
    /// <summary>
    /// The internet-required line is appended to the fallback text passed to Translate, not to its
    /// result, unlike StrNamedUserToolTip, which appends it after translating.
    /// </summary>
    public string StrActivateLicenseOnlineToolTip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrActivateLicenseOnlineToolTip, "Activate your product using a license key.\r\n\r\nEnter the Serial Number and Activation Code provided by WELVIDEX.\r\n\r\nUse this option for standalone licenses and cloud‑hosted floating licenses.\r\n\r\n" + StrInternetConnectionRequired);
    public string StrNamedUserToolTip
    {
      get
      {
        StringBuilder sb = new StringBuilder();
        // Uses the same test as StrNamedUser to choose between the sign-out and sign-in texts.
        if (IsAuthenticated || HasExistingUser)
        {
          sb.Append(NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrNamedUserToolTip2, "Sign out from this device.\r\n\r\nUse this option if you want to stop using the named user license on this device or sign in with a different WELVIDEX Advantage account."));
        }
        else
        {
          sb.Append(NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrNamedUserToolTip, "Sign in to use a Named User license assigned to your account.\r\n\r\nAfter pressing this button, a web page will automatically open, where you must enter the email address and password for your WELVIDEX Advantage account.\r\n\r\nUse this option only if your company has assigned you a Named User license."));
        }

        // The first AppendLine ends the chosen text and the second adds an empty line before the
        // internet-required line.
        sb.AppendLine();
        sb.AppendLine();
        sb.Append(StrInternetConnectionRequired);

        return sb.ToString();
      }
    }
    public string StrConnectToLicenseServerToolTip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrConnectToLicenseServerToolTip, "Connect to a license server on your local network.\r\n\r\nUse this option if your organization manages network licenses on a server.\r\n\r\nRequires the server host name/IP.");
    public string StrActivateLicenseOfflineToolTip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrActivateLicenseOfflineToolTip, "Activate a license without an internet connection.\r\n\r\nUse this option if your computer cannot access the internet.");
    public string StrLicenseManagerToolTip => NavigatorDataContext.Translator.Translate(TranslatableStringIds.StrLicenseManagerToolTip, "Open the License Manager to view, return or troubleshoot existing licenses.");

    public HomePageDataContext(NavigatorDataContext navigatorDataContext, System.Windows.Controls.UserControl parentControl)
        : base(navigatorDataContext, parentControl)
    {
    }

    /// <summary>
    /// These properties are computed from the service and have no setters that could notify, so
    /// code that changes authentication state must call this for the bindings to update.
    /// </summary>
    public void RefreshAuthenticationUI()
    {
      FirePropertiesChanged(nameof(IsAuthenticated), nameof(AuthenticatedUsername), nameof(StrNamedUser), nameof(HasExistingUser), nameof(StrNamedUserToolTip));
    }

    public override void OnPageDisplayed()
    {
      // Base handling runs first; the authentication bindings are then re-read, so each display of
      // the page reflects the current sign-in state.
      base.OnPageDisplayed();
      RefreshAuthenticationUI();
    }

    /// <summary>
    /// Ignores its parameter. Signs out when the user is authenticated or stored and signs in
    /// otherwise, reports the outcome in a message box, then refreshes the bindings.
    /// </summary>
    private void SignIn(object parameter)
    {
      // Offline blocks both directions: an error box is shown and the method returns before
      // touching the service or refreshing the bindings.
      if (IsOffline)
      {
        MessageBox.Show(StrSignInOutWhileOffline, String.Empty, MessageBoxButton.OK, MessageBoxImage.Error);
        return;
      }
      
      // Filled by the service calls with detail text, which is appended to the success or failure
      // message when it is not empty.
      string message = String.Empty;
      
      if (IsAuthenticated || HasExistingUser)
      {
        // A missing service counts as a failed sign-out.
        bool signedOut = CryptlexManager?.CleanupExistingAuthentication(ref message) ?? false;

        if (signedOut)
        {
          MessageBox.Show(StrSignedOutSuccessfully, StrSignOut, MessageBoxButton.OK, MessageBoxImage.Information);
        }
        else
        {
          // On failure ForceWatcherSync is called before the error box, whose text is the failure
          // label followed by the service message on a new line when there is one.
          CryptlexManager?.ForceWatcherSync();
          MessageBox.Show(StrSignOutFailed + (!String.IsNullOrEmpty(message) ? System.Environment.NewLine + message : String.Empty), StrSignOut, MessageBoxButton.OK, MessageBoxImage.Error);
        }
      }
      else
      {
        // A missing service counts as failure; message is read afterwards on both success and
        // failure.
        bool successfull = CryptlexManager?.Authenticate(ref message) ?? false;

        // Runs after Authenticate returns and before any of the message boxes below, whatever the
        // outcome.
        NativeMethods.BringWindowToFront(NavigatorDataContext?.ParentWindow);

        if (successfull)
        {
          // verify if the authenticated user has a named user license assigned to it
          var namedUserLicenses = CryptlexManager?.GetNamedUserLicenses();
          // A null list and an empty list are treated alike, as no named user license assigned.
          if (namedUserLicenses is null || namedUserLicenses.Count == 0)
          {
            var result = MessageBox.Show(StrSignInWarning, StrAuthentication, MessageBoxButton.OKCancel, MessageBoxImage.Question);

            // Any answer other than OK undoes the sign-in through CleanupExistingAuthentication,
            // ignores that call's result and message, refreshes the bindings itself and returns
            // early.
            if (result != MessageBoxResult.OK)
            {
              string cleanupMessage = String.Empty;
              CryptlexManager?.CleanupExistingAuthentication(ref cleanupMessage);
              RefreshAuthenticationUI();
              return;
            }
          }

          // Reached when licenses exist or the user chose OK; for example, a message "X" gives the
          // success label, a line break, then "X".
          var displayMessage = StrSignedInSuccessfully;
          if (!System.String.IsNullOrEmpty(message))
          {
            displayMessage = displayMessage + System.Environment.NewLine + message;
          }

          MessageBox.Show(displayMessage, StrAuthentication, MessageBoxButton.OK, MessageBoxImage.Information);
        }
        else if (!System.String.IsNullOrEmpty(message))
        {
          MessageBox.Show(message, StrAuthentication, MessageBoxButton.OK, MessageBoxImage.Error);
        }
      }

      // Reached on every path except the offline return and the cancelled sign-in, which refreshes
      // before leaving.
      RefreshAuthenticationUI();
    }
  }
}
