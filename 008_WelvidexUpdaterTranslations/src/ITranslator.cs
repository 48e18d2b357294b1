/*
 * A translation contract in which each method takes a default text and returns its result through
 * a ref string.
 */
namespace Welvidex.Updater.Translations
{
    public interface ITranslator
    {
        void StaticTranslateString(string defaultTranslation, ref string translatedString);
        void StaticTranslateStringFromMdb(string defaultTranslation, string automationString, long translatorId, ref string translatedString);
    }
}
