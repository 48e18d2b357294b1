/*
 * Identifies translator sources, typed long like ITranslator's translatorId parameter.
 */
namespace Welvidex.Updater.Translations
{
    public enum TranslatorId : long
    {
        eUpdaterCore  = 100,
        eUpdaterWeb   = 200
	}
}
