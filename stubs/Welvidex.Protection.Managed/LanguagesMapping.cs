// Stand-in part of Welvidex.Protection.Managed: the Windows language id of the user interface.
using System.Globalization;

namespace Welvidex.Protection.Managed
{
    public static class LanguagesMapping
    {
        /// <summary>LANG_ENGLISH, the id used when no language is detected.</summary>
        private const int English = 9;

        /// <summary>The LCID of the current UI culture (e.g. 1031 for de-DE); the invariant culture gives English.</summary>
        public static int GetCurrentUILanguageId()
        {
            var culture = CultureInfo.CurrentUICulture;
            return culture.Equals(CultureInfo.InvariantCulture) ? English : culture.LCID;
        }
    }
}
