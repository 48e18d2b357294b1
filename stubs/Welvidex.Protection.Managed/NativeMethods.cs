// Stand-in part of Welvidex.Protection.Managed: window helpers.
using System.Windows;

namespace Welvidex.Protection.Managed
{
    public static class NativeMethods
    {
        /// <summary>Restores and activates the window, e.g. after a sign-in web page took the focus.</summary>
        public static void BringWindowToFront(Window window)
        {
            if (window == null)
            {
                return;
            }
            if (window.WindowState == WindowState.Minimized)
            {
                window.WindowState = WindowState.Normal;
            }
            window.Activate();
        }
    }
}
