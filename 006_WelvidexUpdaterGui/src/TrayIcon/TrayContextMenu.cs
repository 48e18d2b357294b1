using System.Runtime.InteropServices;
using System.Windows.Forms;
using Microsoft.Win32;

namespace Welvidex.Updater.Gui.TrayIcon;

/// <summary>
/// Native Windows popup context menu used for the tray icon.
/// </summary>
/// <remarks>
/// Uses a Win32 popup menu (<c>CreatePopupMenu</c> + <c>TrackPopupMenuEx</c>) together with the
/// <c>uxtheme.dll</c> ordinals <c>SetPreferredAppMode</c> (135) and <c>FlushMenuThemes</c> (136),
/// so the menu follows the Windows light/dark app theme.
/// </remarks>
internal sealed class TrayContextMenu : IDisposable
{
    #region Constants — native command ids

    /// <summary>
    /// Command id for the "Open Update Manager" menu item.
    /// </summary>
    internal const int CmdOpenManager = 1;

    /// <summary>
    /// Command id for the "Exit" menu item.
    /// </summary>
    internal const int CmdExit = 2;

    /// <summary>
    /// Command id for the "Check for updates" menu item.
    /// </summary>
    internal const int CmdCheckForUpdates = 3;

    #endregion

    #region Constants — native flags

    private const uint MF_STRING = 0x0000;
    private const uint MF_SEPARATOR = 0x00000800;
    private const uint MF_BYCOMMAND = 0x0000;
    private const uint MF_ENABLED = 0x0000;
    private const uint MF_GRAYED = 0x0001;

    // TPM_RETURNCMD returns the selected command synchronously; TPM_NONOTIFY suppresses
    // menu notification messages to the owner window.
    private const uint TPM_RETURNCMD = 0x0100;
    private const uint TPM_RIGHTBUTTON = 0x0002;
    private const uint TPM_LEFTALIGN = 0x0000;
    private const uint TPM_BOTTOMALIGN = 0x0020;
    private const uint TPM_NONOTIFY = 0x0080;
    private const uint WM_NULL = 0x0000;
    private const string ThemeRegistryKeyPath = @"Software\Microsoft\Windows\CurrentVersion\Themes\Personalize";
    private const string ThemeRegistryValueName = "AppsUseLightTheme";
    private const int PreferredAppModeAllowDark = 1;
    private const int PreferredAppModeDefault = 0;

    #endregion

    #region Native interop

    /// <summary>
    /// Creates an empty top-level popup menu.
    /// </summary>
    [DllImport("user32.dll", SetLastError = true)]
    private static extern IntPtr CreatePopupMenu();

    /// <summary>
    /// Appends a single item (separator or string) to an existing menu.
    /// </summary>
    [DllImport("user32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
    private static extern bool AppendMenu(IntPtr hMenu, uint uFlags, uint uIDNewItem, string? lpNewItem);

    /// <summary>
    /// Destroys a popup menu and releases its system resources.
    /// </summary>
    [DllImport("user32.dll")]
    private static extern bool DestroyMenu(IntPtr hMenu);

    /// <summary>
    /// Displays a shortcut menu at the specified location and returns the selected command id.
    /// </summary>
    [DllImport("user32.dll")]
    private static extern int TrackPopupMenuEx(IntPtr hMenu, uint uFlags, int x, int y, IntPtr hwnd, IntPtr lptpm);

    /// <summary>
    /// Enables, disables, or grays menu items.
    /// </summary>
    [DllImport("user32.dll")]
    private static extern bool EnableMenuItem(IntPtr hMenu, uint uIDEnableItem, uint uEnable);

    /// <summary>
    /// Brings the specified top-level window to the foreground and activates it.
    /// </summary>
    [DllImport("user32.dll")]
    private static extern bool SetForegroundWindow(IntPtr hWnd);

    /// <summary>
    /// Posts a message to the message queue of the specified window.
    /// </summary>
    [DllImport("user32.dll")]
    private static extern bool PostMessage(IntPtr hWnd, uint msg, IntPtr wParam, IntPtr lParam);

    /// <summary>
    /// uxtheme.dll ordinal 135: tells USER32 which dark/light mode to use for its popup menus.
    /// </summary>
    [DllImport("uxtheme.dll", EntryPoint = "#135")]
    private static extern int SetPreferredAppMode(int mode);

    /// <summary>
    /// uxtheme.dll ordinal 136: forces USER32 to repaint any cached popup menu themes.
    /// </summary>
    [DllImport("uxtheme.dll", EntryPoint = "#136")]
    private static extern void FlushMenuThemes();

    #endregion

    #region Fields

    private IntPtr _hMenu;
    private readonly MessageSink _messageSink;
    private bool _disposed;

    #endregion

    #region Constructor

    /// <summary>
    /// Builds the menu (Open Update Manager / Check for updates / Exit) with the supplied captions.
    /// </summary>
    public TrayContextMenu(string openManagerText, string exitText, string checkForUpdatesText)
    {
        _messageSink = new MessageSink();
        _hMenu = CreatePopupMenu();

        AppendMenu(_hMenu, MF_STRING, CmdOpenManager, openManagerText);
        AppendMenu(_hMenu, MF_STRING, CmdCheckForUpdates, checkForUpdatesText);
        AppendMenu(_hMenu, MF_STRING, CmdExit, exitText);
        ApplyDarkModePreference();
    }

    #endregion

    #region Show

    /// <summary>
    /// Tracks the popup menu at the given screen position and returns the selected command id,
    /// or 0 when the user dismisses the menu without selecting anything.
    /// </summary>
    /// <param name="x">Screen X coordinate (absolute).</param>
    /// <param name="y">Screen Y coordinate (absolute).</param>
    /// <param name="exitEnabled">Whether the "Exit" item is selectable.</param>
    /// <returns>The selected command id, or 0 on cancellation.</returns>
    public int Show(int x, int y, bool exitEnabled)
    {
        if (_hMenu == IntPtr.Zero)
        {
            return 0;
        }

        // Disable Exit while tracking when exit is locked.
        EnableMenuItem(_hMenu, CmdExit, MF_BYCOMMAND | (exitEnabled ? MF_ENABLED : MF_GRAYED));
        ApplyDarkModePreference();

        SetForegroundWindow(_messageSink.Handle);

        var selected = TrackPopupMenuEx(
            _hMenu,
            TPM_RETURNCMD | TPM_RIGHTBUTTON | TPM_LEFTALIGN | TPM_BOTTOMALIGN | TPM_NONOTIFY,
            x,
            y,
            _messageSink.Handle,
            IntPtr.Zero);

        PostMessage(_messageSink.Handle, WM_NULL, IntPtr.Zero, IntPtr.Zero);
        return selected;
    }

    /// <summary>
    /// Applies the requested USER32 dark mode preference for the current process shell.
    /// </summary>
    private static void ApplyDarkModePreference()
    {
        try
        {
            _ = SetPreferredAppMode(DetectDarkTheme() ? PreferredAppModeAllowDark : PreferredAppModeDefault);
            FlushMenuThemes();
        }
        catch (DllNotFoundException)
        {
            // uxtheme not available; keep the default menu theme.
        }
        catch (EntryPointNotFoundException)
        {
            // Ordinals 135/136 not exported; keep the default menu theme.
        }
    }

    /// <summary>
    /// Detects whether Windows app chrome is using the dark theme.
    /// </summary>
    private static bool DetectDarkTheme()
    {
        try
        {
            using var key = Registry.CurrentUser.OpenSubKey(ThemeRegistryKeyPath);
            return key?.GetValue(ThemeRegistryValueName) is int themeValue && themeValue == 0;
        }
        catch (System.Security.SecurityException)
        {
            // No permission to read the registry; fall back to light.
            return false;
        }
        catch (UnauthorizedAccessException)
        {
            return false;
        }
    }

    #endregion

    #region Dispose

    /// <summary>
    /// Releases the native menu handle and destroys the underlying message window.
    /// </summary>
    public void Dispose()
    {
        if (_disposed)
        {
            return;
        }

        _disposed = true;

        if (_hMenu != IntPtr.Zero)
        {
            DestroyMenu(_hMenu);
            _hMenu = IntPtr.Zero;
        }

        _messageSink.DestroyHandle();
    }

    #endregion

    #region MessageSink

    /// <summary>
    /// Hidden message-only window used as the owner argument for TrackPopupMenuEx.
    /// </summary>
    private sealed class MessageSink : NativeWindow
    {
        public MessageSink()
        {
            var cp = new CreateParams
            {
                Parent = HWND_MESSAGE,
            };
            CreateHandle(cp);
        }

        /// <summary>
        /// Parent handle value for a message-only window (HWND_MESSAGE).
        /// </summary>
        private static readonly IntPtr HWND_MESSAGE = new(-3);
    }

    #endregion
}
