/*
 * Runs a stack-based page navigator inside a window: OpenPage pushes page view models, GoBack pops
 * them, and the top page drives the title, the banner and whether the window may close. The
 * constructor wires the window's Closing and KeyDown events, then opens the home page that the
 * generator produces. Services are kept in a list of objects and looked up by type. Child
 * navigators receive the same list instance, so a service added in a child stays visible to the
 * parent. Popping the last page sets the window's dialog result and closes the window.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;

using resourcesGui.Utils;

namespace resourcesGui.Navigator
{
    public class NavigatorDataContext : DataContextBase
    {
        public NavigatorWindow ParentWindow { get { return parentWindow; } }

        public ITranslator Translator { get { return translator; } }

        /// <summary>
        /// Example: with applicationTitle "Tool" and a page titled "Servers" this yields "Tool -
        /// Servers"; with no page, or a page whose title is null, it is just "Tool". A null
        /// applicationTitle falls back to the translated default.
        /// </summary>
        public string Title
        { get { return (applicationTitle ?? Translator.Translate(TranslatableStringIds.LicenseUtility, "License Utility")) + (currentPage?.Title != null ? " - " + currentPage.Title : string.Empty); } }

        public BitmapImage Banner
        {
            get
            {
                // Before any page is open the full banner is shown; after that, each page chooses
                // the full or the thin banner.
                return (currentPage != null) ? (currentPage.IsFullBanner ? BannerFull : BannerThin) : BannerFull;
            }
        }

        /// <summary>
        /// Title and Banner are notified too, because both derive from the current page;
        /// OnPageDisplayed runs only after bindings have been told of the change.
        /// </summary>
        public NavigatorPageDataContext CurrentPage { get { return currentPage; } set { currentPage = value; FirePropertyChanged(nameof(CurrentPage)); FirePropertyChanged(nameof(Title)); FirePropertyChanged(nameof(Banner)); currentPage?.OnPageDisplayed(); } }

        public NavigatorDataContext(NavigatorWindow parentWindow, List<object> services, ITranslator translator, INavigatorHomePageGenerator homePageGenerator, string applicationTitle = null)
        {
            this.parentWindow = parentWindow;
            this.services = services;
            this.translator = translator;
            this.applicationTitle = applicationTitle;
            
            // Vetoes closing by any route while the top page reports that it cannot close.
            parentWindow.Closing += new CancelEventHandler((object sender, CancelEventArgs e) =>
            {
                if (currentPage?.CanClose == false)
                {
                    e.Cancel = true;
                }
            });

            parentWindow.KeyDown += new KeyEventHandler((object sender, KeyEventArgs e) =>
            {
                // Enter that no input element handled goes back, which closes the window from the home page.
                if (e.Key == Key.Enter)
                {
                    e.Handled = true;
                    GoBack();
                }
            });

            // Runs after the fields are assigned, because opening a page raises change
            // notifications for Title and Banner, which read them.
            OpenPage(homePageGenerator.GenerateHomePage(this));
        }

        public void OpenPage(UserControl userControl)
        {
            // A control whose DataContext is not a navigator page is ignored without any error.
            var pageDataContext = userControl.DataContext as NavigatorPageDataContext;
            if (pageDataContext == null)
            {
                return;
            }
            OpenPage(pageDataContext);
        }

        public void OpenPage(NavigatorPageDataContext pageDataContext)
        {
            pages.Push(pageDataContext);
            CurrentPage = pageDataContext;
        }

        public bool GoBack()
        {
            // Returns false and changes nothing when there is no page or the page forbids going
            // back.
            if (currentPage?.CanGoBack != true)
            {
                return false;
            }

            // The last page also needs CanClose, because popping it closes the window.
            if (pages.Count == 1 && currentPage?.CanClose == false)
            {
                return false;
            }

            pages.Pop();

            if (pages.Count == 0)
            {
                // currentPage still holds the page that was just popped, so its
                // ClosingDialogResult becomes the window's result.
                ParentWindow.DialogResult = currentPage?.ClosingDialogResult;
                ParentWindow.Close();
            }
            else
            {
                CurrentPage = pages.Peek();
            }

            return true;
        }

        public bool? ShowChildNavigator(INavigatorHomePageGenerator homePageGenerator, out NavigatorWindow navigatorWindow)
        {
            // The child receives this navigator's service list itself rather than a copy and is
            // owned by this window; ShowDialog blocks until the child closes.
            navigatorWindow = new NavigatorWindow(GetServices(), Translator, homePageGenerator)
            {
                Owner = ParentWindow
            };
            return navigatorWindow.ShowDialog();
        }

        public List<object> GetServices()
        {
            return services;
        }

        public T GetService<T>() where T : class
        {
            // Returns the first service assignable to T, in insertion order, or null if there is
            // none.
            foreach (var service in services)
            {
                var serviceT = service as T;
                if (serviceT != null)
                {
                    return serviceT;
                }
            }
            return null;
        }

        public bool AddService<T>(T newService) where T : class
        {
            // Any existing service that is a T, including an instance of a subclass, blocks the
            // add and makes the method return false.
            foreach (var service in services)
            {
                if (service is T)
                {
                    // Service exists.
                    return false;
                }
            }
            
            services.Add(newService);
            return true;
        }

        public IEnumerable<T> GetServices<T>() where T : class
        {
            // Lazily yields every service assignable to T, in list order.
            foreach (var service in services)
            {
                var serviceT = service as T;
                if (serviceT != null)
                {
                    yield return serviceT;
                }
            }
        }

        private NavigatorWindow parentWindow;
        private ITranslator translator;
        private string applicationTitle;
        private NavigatorPageDataContext currentPage;

        /// <summary>
        /// The constructor replaces this list with its argument, so the initializer's list is not
        /// kept after construction.
        /// </summary>
        private List<object> services = new List<object>();

        /// <summary>
        /// Navigation history; after OpenPage, or after a GoBack that leaves pages on the stack,
        /// its top is the current page.
        /// </summary>
        private readonly Stack<NavigatorPageDataContext> pages = new Stack<NavigatorPageDataContext>();

        BitmapImage BannerFull { get; } = new BitmapImage(new Uri(PackUriHelper.GetImageUri("BannerFull", "png")));
        BitmapImage BannerThin { get; } = new BitmapImage(new Uri(PackUriHelper.GetImageUri("BannerThin", "png")));
    }
}
