/*
 * Base view model for a navigator page. Derived pages supply a title and may override the defaults
 * that steer the navigator: a thin banner, closing allowed, a null dialog result and permission to
 * go back. Button captions are translated through the owning navigator's translator, so the
 * navigator must be non-null before they are read. The navigator calls OnPageDisplayed each time
 * the page becomes current.
 */
using System.Windows.Controls;

namespace resourcesGui.Navigator
{
    public abstract class NavigatorPageDataContext : DataContextBase
    {
        public abstract string Title { get; }

        public NavigatorDataContext NavigatorDataContext { get { return navigatorDataContext; } }

        public UserControl ParentControl { get { return parentControl; } }

        public virtual bool IsFullBanner { get { return false; } }

        public virtual bool CanClose { get { return true; } }

        public virtual bool? ClosingDialogResult { get { return null; } }

        public virtual bool CanGoBack { get { return true; } } // Can return to previous page.

        public virtual string StrBack { get {return NavigatorDataContext.Translator.Translate(TranslatableStringIds.Back, "Back"); } }

        public virtual string StrCancel { get {return NavigatorDataContext.Translator.Translate(TranslatableStringIds.Cancel, "Cancel"); } }

        public virtual string StrOk { get {return NavigatorDataContext.Translator.Translate(TranslatableStringIds.Ok, "Ok"); } }

        public NavigatorPageDataContext(NavigatorDataContext navigatorDataContext, UserControl parentControl)
        {
            this.navigatorDataContext = navigatorDataContext;
            this.parentControl = parentControl;
        }

        public virtual void OnPageDisplayed()
        {
        }

        private NavigatorDataContext navigatorDataContext;
        private UserControl parentControl;
    }
}
