using Welvidex.Updater.Translations.Data;

namespace Welvidex.Updater.Translations;

/// <summary>
///     Translator that manages multiple translation databases (Core and Web) simultaneously
///     Routes translation requests to the appropriate database based on TranslatorId
/// </summary>
internal class MultiDatabaseTranslator : ITranslator
{
    private readonly Dictionary<TranslatorId, ITranslator> _translators;
    private readonly CoreTranslationDbContextFactory _coreDbContextFactory = new();
    private readonly WebTranslationDbContextFactory _webDbContextFactory = new();

    public MultiDatabaseTranslator(LanguageId languageId)
    {
        _translators = [];

        // Initialize Core database translator
        TranslationDbContext coreDbContext = _coreDbContextFactory.CreateDbContext([]);
        _translators[TranslatorId.eUpdaterCore] = new EfTranslator(coreDbContext, languageId);

        // Initialize Web database translator
        TranslationDbContext webDbContext = _webDbContextFactory.CreateDbContext([]);
        _translators[TranslatorId.eUpdaterWeb] = new EfTranslator(webDbContext, languageId);
    }

    public void StaticTranslateString(string defaultTranslation, ref string translatedString)
    {
        // Static translations are not dependent on a specific database
        // Fallback to default translation
        translatedString = defaultTranslation;
    }

    public void StaticTranslateStringFromMdb(string defaultTranslation, string automationString, long translatorId,
        ref string translatedString)
    {
        TranslatorId translator = (TranslatorId)translatorId;

        if (_translators.TryGetValue(translator, out ITranslator? specificTranslator))
        {
            specificTranslator.StaticTranslateStringFromMdb(defaultTranslation, automationString, translatorId,
                ref translatedString);
        }
        else
        {
            // Fallback to default translation if translator not found
            translatedString = defaultTranslation;
        }
    }
}
