/*
 * Runs a system tray icon on its own STA thread that pumps a WPF dispatcher loop. Initialize
 * builds three coloured-dot variants of the application icon on the calling thread, then starts
 * the tray thread. That thread creates the context menu and NotifyIcon, wires the click handlers
 * and signals Initialize to return. Every later public call hands its work to that thread's
 * dispatcher with a synchronous Invoke, so the caller waits until the icon, tooltip, balloon or
 * manager window has been updated. Until Initialize has run, these calls do nothing, and Dispose
 * tears everything down on the tray thread before stopping its loop.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Windows.Forms;
using Welvidex.Updater.Gui.Navigator;
using Welvidex.Updater.Gui.Helpers;
using Welvidex.Updater.Gui.Interfaces;
using Welvidex.Updater.Translations;

namespace Welvidex.Updater.Gui.TrayIcon;

/// <summary>
/// Manages the system tray icon including its display, context menu, and interactions.
/// This class handles the WinForms NotifyIcon control which provides the tray icon functionality.
/// </summary>
internal class TrayIconManager(
    Welvidex.Updater.Translations.ITranslator translator,
    Func<NavigatorWindow> managerWindowFactory, 
    Func<bool> canExit,
    Action requestExit,
    Action requestUpdateCheck) : Welvidex.Updater.Gui.Interfaces.ITrayIconService, IDisposable
{
    /// <summary>
    /// Called only when no manager window is open, so at most one window exists at a time.
    /// </summary>
    private readonly Func<NavigatorWindow> _managerWindowFactory = managerWindowFactory;
    /// <summary>
    /// Read again on every right click, and the current result is passed to the context menu's Show
    /// call.
    /// </summary>
    private readonly Func<bool> _canExit = canExit;
    private readonly Action _requestExit = requestExit;
    private NotifyIcon? _notifyIcon;
    private NavigatorWindow? _managerWindow;
    /// <summary>
    /// Dispatcher of the tray thread, assigned before the initialization event is signalled, so it
    /// is non-null once Initialize returns. NotifyIcon and manager window access goes through it.
    /// </summary>
    private System.Windows.Threading.Dispatcher? _dispatcher;
    /// <summary>
    /// Signalled by the tray thread after the NotifyIcon exists and the idle state has been
    /// applied. Initialize blocks on it so callers never see a half-built tray.
    /// </summary>
    private readonly ManualResetEventSlim _initializationComplete = new(false);
    private Thread? _uiThread;
    private bool _isDisposed;
    // Cached icons and handles (single instances, disposed on Dispose)
    private Icon? _baseIcon;
    private Icon? _downloadingIcon;
    private Icon? _installingIcon;
    private Icon? _updatesAvailableIcon;
    /// <summary>
    /// Native HICONs from Bitmap.GetHicon, kept next to their Icon wrappers so Dispose can release
    /// them with DestroyIcon. Zero means no handle was created.
    /// </summary>
    private IntPtr _downloadingIconHandle = IntPtr.Zero;
    private IntPtr _installingIconHandle = IntPtr.Zero;
    private IntPtr _updatesAvailableIconHandle = IntPtr.Zero;
    // Track current status
    private TrayIconStatus _currentStatus = TrayIconStatus.Idle;
    // Native context menu
    private TrayContextMenu? _contextMenu;
    /// <summary>
    /// Click handler added by the most recent callback balloon. Each new balloon detaches it first,
    /// so clicking a later balloon cannot run an older callback.
    /// </summary>
    private EventHandler? _balloonTipClickedHandler;

    private ITranslator StringTranslatorCs { get; } = translator;

    /// <summary>
    /// Initializes the tray icon manager.
    /// </summary>
    /// <exception cref="ObjectDisposedException">Thrown if the manager has been disposed.</exception>
    public void Initialize()
    {
        // Unlike the update methods, which return quietly after disposal, Initialize throws.
        if (_isDisposed)
        {
            throw new ObjectDisposedException(nameof(TrayIconManager));
        }

        // Create icons on the calling thread so they're ready
        // before the UI thread starts.
        _baseIcon = SystemIcons.Application;
        (_downloadingIcon, _downloadingIconHandle) = CreateIconWithOverlay(_baseIcon, UiColors.DownloadingColor);
        (_installingIcon, _installingIconHandle) = CreateIconWithOverlay(_baseIcon, UiColors.InstallingColor);
        (_updatesAvailableIcon, _updatesAvailableIconHandle) = CreateIconWithOverlay(_baseIcon, UiColors.UpdatesAvailableColor, topRight: true);

        // Everything created in this delegate belongs to the tray thread, which is why the other
        // methods reach it only through _dispatcher.
        _uiThread = new Thread(() =>
        {
            // The first access to CurrentDispatcher on a thread creates a dispatcher bound to that
            // thread.
            _dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher;
            _contextMenu = CreateNativeContextMenu();
            _notifyIcon = new NotifyIcon
            {
                Icon = _baseIcon,
                Visible = true,
            };

            // Only a right click opens the menu. Double clicks are handled separately below.
            _notifyIcon.MouseClick += (s, e) =>
            {
                if (e.Button == MouseButtons.Right)
                {
                    // Show returns the id of the chosen command. A value that matches none of the
                    // three constants, such as a dismissed menu, leads to no action.
                    int cmd = _contextMenu.Show(System.Windows.Forms.Control.MousePosition.X, System.Windows.Forms.Control.MousePosition.Y, _canExit());
                    if (cmd == TrayContextMenu.CmdOpenManager)
                    {
                        ShowManagerWindow();
                    }
                    else if (cmd == TrayContextMenu.CmdExit)
                    {
                        _requestExit();
                    }
                    else if (cmd == TrayContextMenu.CmdCheckForUpdates)
                    {
                        requestUpdateCheck();
                    }
                }
            };

            string ttOpen = string.Empty;
            // The return value is ignored and ttOpen is used as it comes back. The
            // UpdateStatus(Idle) call below replaces this text.
            StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_OPEN", "Onix Updater", 100, out ttOpen);
            _notifyIcon.Text = ttOpen;

            // Handle double-click on tray icon to open the manager window
            _notifyIcon.DoubleClick += (s, e) =>
            {
                ShowManagerWindow();
            };

            // Set initial state
            UpdateStatus(TrayIconStatus.Idle);
            // This must come before Dispatcher.Run, because Run blocks until the dispatcher shuts
            // down and a later Set would never release Initialize.
            _initializationComplete.Set();
            // Pumps messages on this thread until Dispose calls InvokeShutdown.
            System.Windows.Threading.Dispatcher.Run();
        });
        
        // STA is required for the WinForms and WPF objects created on this thread.
        _uiThread.SetApartmentState(ApartmentState.STA);
        // As a background thread it does not keep the process alive.
        _uiThread.IsBackground = true;
        _uiThread.Name = "TrayIconUIThread";
        _uiThread.Start();
        
        // Wait for initialization to complete
        _initializationComplete.Wait();
    }

    /// <summary>
    /// Updates the tray icon status and appearance.
    /// </summary>
    /// <param name="status">The new status to display.</param>
    /// <param name="productName">The name of the product with an active operation.</param>
    /// <param name="progress">The download progress percentage (0-100), if applicable.</param>
    public void UpdateStatus(TrayIconStatus status, string? productName = null, int? progress = null)
    {
        // Before Initialize or after Dispose, the call is dropped without an error.
        if (_isDisposed || _notifyIcon == null || _dispatcher == null) return;

        _currentStatus = status;
            
        // Invoke is synchronous, so the caller blocks until the tray thread has applied the
        // change. When called from the tray thread itself, the delegate runs inline.
        _dispatcher.Invoke(() =>
        {
            // Checked again because Dispose may null the icon between the outer check and this
            // delegate running.
            if (_notifyIcon == null) return;

            // 1. Update icon (cached, no per-call creation/disposal)
            _notifyIcon.Icon = status switch
            {
                TrayIconStatus.UpdatesAvailable => _updatesAvailableIcon,
                TrayIconStatus.Downloading => _downloadingIcon,
                TrayIconStatus.Installing => _installingIcon,
                _ => _baseIcon
            };

            // 2. Update tooltip
            string tooltip = string.Empty;
            // Idle and any unlisted status fall through to the click-to-open text.
            switch (status)
            {
                case TrayIconStatus.UpdatesAvailable:
                    StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_UPDATES_AVAILABLE", "Updates Available", 100, out tooltip);
                    break;
                case TrayIconStatus.Downloading:
                    StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_DOWNLOADING", "Downloading...", 100, out tooltip);
                    break;
                case TrayIconStatus.Installing:
                    StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_INSTALLING", "Installing...", 100, out tooltip);
                    break;
                default:
                    StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_CLICK_TO_OPEN", "Click to open", 100, out tooltip);
                    break;
            }

            string fullText;
            // With the default strings, Downloading with product "Foo" and progress 40 gives
            // "Downloading... (Foo - 40%)". Without progress it gives "Downloading... - Foo", and
            // without a product it gives "Updater - Downloading...".
            if (!string.IsNullOrEmpty(productName))
            {
                if (progress != null)
                {
                    fullText = $"{tooltip} ({productName} - {progress}%)";
                }
                else
                {
                    fullText = string.Concat(tooltip, " - ", productName);
                }
            }
            else
            {
                StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_APPLICATION", "Updater", 100, out string productConst);
                fullText = string.Concat(productConst, " - ", tooltip);
            }

            // NotifyIcon.Text has a 127-character limit for tooltips.
            // If the formatted text exceeds it, truncate with ellipsis.
            _notifyIcon.Text = fullText.Length > 127 ? string.Concat(fullText.AsSpan(0, 124), "...") : fullText;
        });
    }

    /// <summary>
    /// Updates the tray icon and tooltip with the list of pending and in-progress operations.
    /// </summary>
    /// <param name="operations">List of operations to display.</param>
    public void UpdateOperations(IEnumerable<TrayIconOperation> operations)
    {
        if (_isDisposed || _notifyIcon == null || _dispatcher == null) return;

        // The list is materialized once, because the delegate enumerates it several times with
        // Any, Count and Take.
        var operationsList = operations.ToList();

        _dispatcher.Invoke(() =>
        {
            if (_notifyIcon == null) return;

            // Determine the aggregate status from all operations
            var aggregateStatus = TrayIconStatus.Idle;
            // Priority is UpdatesAvailable, then Installing, then Downloading. For example, one
            // downloading and one installing operation show the installing icon. An empty list, or
            // one with only other statuses, stays Idle.
            if (operationsList.Any(o => o.Status == TrayIconStatus.UpdatesAvailable))
                aggregateStatus = TrayIconStatus.UpdatesAvailable;
            else if (operationsList.Any(o => o.Status == TrayIconStatus.Installing))
                aggregateStatus = TrayIconStatus.Installing;
            else if (operationsList.Any(o => o.Status == TrayIconStatus.Downloading))
                aggregateStatus = TrayIconStatus.Downloading;

            // Update icon (cached, no per-call creation/disposal)
            _notifyIcon.Icon = aggregateStatus switch
            {
                TrayIconStatus.UpdatesAvailable => _updatesAvailableIcon,
                TrayIconStatus.Downloading => _downloadingIcon,
                TrayIconStatus.Installing => _installingIcon,
                _ => _baseIcon
            };

            // Update tooltip
            if (operationsList.Count == 0)
            {
                // An empty list gets fixed idle text, and no length check is applied on this
                // branch.
                string ttIdle = string.Empty;
                StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_IDLE", "Onix Updater - Idle", 100, out ttIdle);
                string ttClick = string.Empty;
                StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_CLICK_TO_OPEN", "Click to open", 100, out ttClick);
                _notifyIcon.Text = $"{ttIdle} - {ttClick}";
            }
            else
            {
                var tooltipParts = new List<string>();

                // Only the first three operations are described. The remainder is summarized as a
                // count below.
                foreach (var op in operationsList.Take(3))
                {
                    string label = string.Empty;
                    switch (op.Status)
                    {
                        case TrayIconStatus.UpdatesAvailable:
                            StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_AVAILABLE", "Available", 100, out label);
                            break;
                        case TrayIconStatus.Downloading:
                            StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_DOWNLOADING_SHORT", "Downloading", 100, out label);
                            break;
                        case TrayIconStatus.Installing:
                            StringTranslatorCs.TryTranslateStringKey("CONST_TRAY_TOOLTIP_INSTALLING_SHORT", "Installing", 100, out label);
                            break;
                        default:
                            // Other statuses get an empty label, so the item text starts with ":
                            // ".
                            label = "";
                            break;
                    }

                    string itemText;
                    // Speed and ETA appear only when both format to non-empty text. Either
                    // formatter returns empty for values of zero or less, which drops both. For
                    // example, 42%, 2621440 B/s and 90 s give "Downloading: Foo (42% 2.5MBps 1m)".
                    if (op.Status == TrayIconStatus.Downloading && op.Progress.HasValue)
                    {
                        string progressInfo = $"{op.Progress}%";
                        string speedInfo = op.DownloadSpeed.HasValue
                            ? FormatSpeed(op.DownloadSpeed.Value)
                            : "";
                        string etaInfo = op.EtaSeconds.HasValue
                            ? FormatEta(op.EtaSeconds.Value)
                            : "";

                        if (!string.IsNullOrEmpty(speedInfo) && !string.IsNullOrEmpty(etaInfo))
                        {
                            itemText = $"{label}: {op.ProductName} ({progressInfo} {speedInfo} {etaInfo})";
                        }
                        else
                        {
                            itemText = $"{label}: {op.ProductName} ({progressInfo})";
                        }
                    }
                    else if (op.Progress.HasValue)
                    {
                        // Operations that are not downloading, or that have no progress, show the
                        // target version instead of speed data.
                        itemText = $"{label}: {op.ProductName} v{op.TargetVersion} ({op.Progress}%)";
                    }
                    else
                    {
                        itemText = $"{label}: {op.ProductName} v{op.TargetVersion}";
                    }
                    tooltipParts.Add(itemText);
                }

                if (operationsList.Count > 3)
                {
                    // For example, five operations give three items followed by "+2 more...".
                    tooltipParts.Add($"+{operationsList.Count - 3} more...");
                }

                string finalText = string.Join(", ", tooltipParts);

                // 124 characters plus the three-character ellipsis make exactly 127.
                _notifyIcon.Text = finalText.Length > 127
                    ? string.Concat(finalText.AsSpan(0, 124), "...")
                    : finalText;
            }
        });
    }

    /// <summary>
    /// Shows a balloon notification from the tray icon.
    /// </summary>
    /// <param name="title">The title of the notification.</param>
    /// <param name="message">The message content.</param>
    public void ShowBalloonNotification(string title, string message)
    {
        // Detaching the previous callback handler means clicking this plain balloon runs nothing.
        // The 5000 is the timeout in milliseconds passed to ShowBalloonTip.
        if (_isDisposed || _notifyIcon == null || _dispatcher == null) return;

        _dispatcher.Invoke(() =>
        {
            if (_notifyIcon != null)
            {
                // Removing a null or already-removed delegate from an event has no effect, so this
                // is safe on the first call.
                _notifyIcon.BalloonTipClicked -= _balloonTipClickedHandler;
                _notifyIcon.BalloonTipTitle = title;
                _notifyIcon.BalloonTipText = message;
                _notifyIcon.ShowBalloonTip(5000);
            }
        });
    }

    /// <summary>
    /// Shows a balloon notification with a callback when clicked.
    /// </summary>
    /// <param name="title">The title of the notification.</param>
    /// <param name="message">The message content.</param>
    /// <param name="onClicked">Callback to invoke when the notification is clicked.</param>
    public void ShowBalloonNotificationWithCallback(string title, string message, Action onClicked)
    {
        if (_isDisposed || _notifyIcon == null || _dispatcher == null) return;

        _dispatcher.Invoke(() =>
        {
            if (_notifyIcon != null)
            {
                _notifyIcon.BalloonTipClicked -= _balloonTipClickedHandler;
                
                // When onClicked is null, this behaves like ShowBalloonNotification.
                if (onClicked != null)
                {
                    // The variable is declared before the lambda so the lambda can refer to itself
                    // when unsubscribing.
                    EventHandler? handler = null;
                    handler = (s, e) =>
                    {
                        // The finally block unsubscribes even if the callback throws. The
                        // exception still propagates on the tray thread.
                        try 
                        {
                            onClicked.Invoke();
                        }
                        finally
                        {
                            // Remove handler after invoke to prevent memory leaks
                            if (_notifyIcon != null) 
                                _notifyIcon.BalloonTipClicked -= handler;
                        }
                    };
                    _notifyIcon.BalloonTipClicked += handler;
                    // Remembered so the next balloon call can detach it if this balloon is never
                    // clicked.
                    _balloonTipClickedHandler = handler;
                }

                _notifyIcon.BalloonTipTitle = title;
                _notifyIcon.BalloonTipText = message;
                _notifyIcon.ShowBalloonTip(5000);
            }
        });
    }

    private void OnBalloonTipClicked(object? sender, EventArgs e)
    {
    }

    /// <summary>
    /// Creates a native Win32 context menu for the tray icon.
    /// </summary>
    private TrayContextMenu CreateNativeContextMenu()
    {
        string openUpdater = string.Empty;
        // The three labels are translated once, when the menu is built on the tray thread, and
        // handed to TrayContextMenu as plain strings.
        StringTranslatorCs.TryTranslateStringKey("CONST_MENU_OPEN_UPDATER", "Open Visualization Manager", 100, out openUpdater);
        string exit = string.Empty;
        StringTranslatorCs.TryTranslateStringKey("CONST_MENU_EXIT", "Exit", 100, out exit);
        StringTranslatorCs.TryTranslateStringKey("CONST_MENU_CHECK_FOR_UPDATES", "Check for updates", 100, out string checkForUpdates);

        return new TrayContextMenu(openUpdater, exit, checkForUpdates);
    }

    /// <summary>
    /// Gets whether the manager window is currently open.
    /// </summary>
    public bool IsManagerWindowOpen => _managerWindow != null;

    /// <summary>
    /// Can be called from any thread. An already open window is restored from minimized and brought
    /// forward instead of creating a second one.
    /// </summary>
    public void ShowManagerWindow()
    {
        // Before Initialize there is no dispatcher, so the call has no effect.
        if (_dispatcher == null) return;
        _dispatcher.Invoke(() =>
        {
            if (_managerWindow != null)
            {
                if (_managerWindow.WindowState == WindowState.Minimized)
                {
                    _managerWindow.WindowState = WindowState.Normal;
                }
                _managerWindow.Activate();
                return;
            }

            _managerWindow = _managerWindowFactory();
            // The Closed handler clears the field, so the next call builds a fresh window through
            // the factory.
            _managerWindow.Closed += OnManagerWindowClosed;
            _managerWindow.Show();
            _managerWindow.Activate();
        });
    }

    /// <summary>
    /// Runs on the tray thread that owns the window. Unsubscribing and clearing the field drop the
    /// reference to the closed window and make IsManagerWindowOpen false.
    /// </summary>
    private void OnManagerWindowClosed(object? sender, EventArgs e)
    {
        if (_managerWindow != null)
        {
            _managerWindow.Closed -= OnManagerWindowClosed;
            _managerWindow = null;
        }
    }

    /// <summary>
    /// Rates below 1048576 (1024 × 1024) bytes per second are shown in KBps, higher ones in MBps,
    /// with at most one decimal. For example, 1536 gives "1.5KBps" and 0 gives an empty string.
    /// </summary>
    private string FormatSpeed(double bytesPerSecond)
    {
        if (bytesPerSecond <= 0) return "";
        if (bytesPerSecond < 1048576)
        {
            double kbps = bytesPerSecond / 1024.0;
            return $"{kbps:0.#}KBps";
        }
        else
        {
            double mbps = bytesPerSecond / 1048576.0;
            return $"{mbps:0.#}MBps";
        }
    }

    /// <summary>
    /// Truncates to the largest whole unit rather than rounding. For example, 59.9 gives "59s",
    /// 3599 gives "59m" and 7200 gives "2h". Zero or less gives an empty string.
    /// </summary>
    private string FormatEta(double seconds)
    {
        if (seconds <= 0) return "";
        if (seconds < 60)
        {
            return $"{(int)seconds}s";
        }
        else if (seconds < 3600)
        {
            int minutes = (int)(seconds / 60);
            return $"{minutes}m";
        }
        else
        {
            int hours = (int)(seconds / 3600);
            return $"{hours}h";
        }
    }

    /// <summary>
    /// Copies the base icon onto a new bitmap and paints a white-outlined filled circle half the
    /// icon's width in one corner. For a 32-pixel bitmap, dotSize is 16 and margin is 1, so x is 15
    /// and y is 15 (bottom-right) or 1 when topRight is set.
    /// </summary>
    private (Icon Icon, IntPtr Handle) CreateIconWithOverlay(Icon baseIcon, System.Drawing.Color overlayColor, bool topRight = false)
    {
        using Bitmap baseBitmap = baseIcon.ToBitmap();
        var size = new System.Drawing.Size(baseBitmap.Width, baseBitmap.Height);
        using var bitmap = new Bitmap(size.Width, size.Height);
        using (var g = System.Drawing.Graphics.FromImage(bitmap))
        {
            g.DrawImage(baseBitmap, 0, 0, size.Width, size.Height);

            // Small dot overlay in the corner indicating status
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

            int dotSize = (int)(size.Width * 0.5f);
            int margin = (int)(size.Width * 0.05f);
            int x = size.Width - dotSize - margin;
            int y = topRight ? margin : size.Height - dotSize - margin;

            using (var brush = new System.Drawing.SolidBrush(overlayColor))
            using (var pen = new System.Drawing.Pen(System.Drawing.Color.White, 1))
            {
                g.FillEllipse(brush, x, y, dotSize, dotSize);
                g.DrawEllipse(pen, x, y, dotSize, dotSize);
            }
        }

        // GetHicon creates a native handle that disposing the Bitmap does not free, and an Icon
        // from FromHandle does not own it. The handle is therefore returned so Dispose can call
        // DestroyIcon.
        IntPtr hIcon = bitmap.GetHicon();
        return (Icon.FromHandle(hIcon), hIcon);
    }


    public void Dispose()
    {
        // Later calls return immediately.
        if (_isDisposed)
            return;

        // Set first so update calls arriving meanwhile see it and return early.
        _isDisposed = true;

        var dispatcher = _dispatcher;
        if (dispatcher != null)
        {
            // Use Invoke (synchronous, no timeout) so cleanup is guaranteed to complete.
            dispatcher.Invoke(() =>
            {
                // Close raises Closed, which already clears the field through
                // OnManagerWindowClosed. The explicit null covers the window either way.
                if (_managerWindow != null)
                {
                    _managerWindow.Close();
                    _managerWindow = null;
                }

                if (_notifyIcon != null)
                {
                    // Hiding the icon before disposing it removes it from the notification area.
                    _notifyIcon.Visible = false;
                    _notifyIcon.Dispose();
                    _notifyIcon = null;
                }

                // Dispose cached overlay icons and bitmapped HICONs
                _downloadingIcon?.Dispose();
                if (_downloadingIconHandle != IntPtr.Zero) DestroyIcon(_downloadingIconHandle);

                _installingIcon?.Dispose();
                if (_installingIconHandle != IntPtr.Zero) DestroyIcon(_installingIconHandle);

                _updatesAvailableIcon?.Dispose();
                if (_updatesAvailableIconHandle != IntPtr.Zero) DestroyIcon(_updatesAvailableIconHandle);

                _baseIcon?.Dispose();

                _contextMenu?.Dispose();

                // This delegate runs on the tray thread, so CurrentDispatcher is that thread's
                // dispatcher. Shutting it down makes Dispatcher.Run return and the thread end.
                System.Windows.Threading.Dispatcher.CurrentDispatcher.InvokeShutdown();
            });
        }

        // If Initialize never ran, _dispatcher is null and only this event is released.
        _initializationComplete.Dispose();
    }

    /// <summary>
    /// Win32 DestroyIcon, used to free the HICONs that GetHicon created for the overlay icons.
    /// </summary>
    [DllImport("user32.dll", SetLastError = true)]
    private static extern bool DestroyIcon(IntPtr hIcon);
}
