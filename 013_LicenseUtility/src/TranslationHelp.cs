using Welvidex.Protection.Managed;
using resourcesGui;

namespace LicenseUtility
{
    /// <summary>
    /// In order to provide better support for multiple languages, this executable has a built-in translation mechanism. Consumers can make use of <see cref="GetInstance"/> to create a translator which contains the available translation strings supported by this application.
    /// </summary>
    public class TranslationHelp : ITranslator
    {
        static TranslationHelp instance;
        CryptlexLicenseUtilityManagerCs manager;

        private TranslationHelp(CryptlexLicenseUtilityManagerCs manager)
        {
            this.manager = manager;
        }
        /// <summary>
        /// The first manager passed in is kept for the life of the process; the manager given in
        /// later calls is ignored. This is not thread-safe.
        /// </summary>
        public static TranslationHelp GetInstance(CryptlexLicenseUtilityManagerCs manager)
        {
            if (instance == null)
            {
                instance = new TranslationHelp(manager);
            }
            return instance;
        }

        #region Translation methods
        /// <summary>
        /// Provides the translation string for the supplied string ID. If no translation was found, the original provided <paramref name="fallbackString"/> is returned.
        /// </summary>
        /// <param name="stringId">The string ID of the translation string.</param>
        /// <param name="fallbackString">The original string in English.</param>
        /// <returns>The translated string or the original string if there is no translation provided.</returns>
        public string Translate(TranslatableStringIds stringId, string fallbackString = "")
        {
            // The string ID's numeric value is used as the prompt identifier in the Cryptlex
            // manager.
            return manager.GetPrompt((int)stringId, fallbackString);
        }

        #endregion Translation methods
    }
}
