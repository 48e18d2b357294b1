using System.Collections.Concurrent;
using Welvidex.Updater.Translations.Data;

namespace Welvidex.Updater.Translations;

/// <summary>
///     Translator that can dynamically switch translations based on the current culture.
///     Creates language-specific translators on demand with caching for performance.
///     Caches language-specific translators to avoid repeated database connections.
/// </summary>
internal class MultiLanguageEfTranslator : ITranslator
{
    private readonly Func<TranslationDbContext> _dbContextFactory;
    private readonly CultureToLanguageMapper _cultureMapper;
    private readonly ConcurrentDictionary<LanguageId, ITranslator> _translatorsByLanguage;
    private readonly object _cacheLock = new();

    public MultiLanguageEfTranslator(Func<TranslationDbContext> dbContextFactory,
        CultureToLanguageMapper cultureMapper)
    {
        _dbContextFactory = dbContextFactory;
        _cultureMapper = cultureMapper;
        _translatorsByLanguage = new();
    }

    public void StaticTranslateString(string defaultTranslation, ref string translatedString)
    {
        translatedString = defaultTranslation;
    }

    public void StaticTranslateStringFromMdb(string defaultTranslation, string automationString, long translatorId,
        ref string translatedString)
    {
        // Get the current culture from the current thread
        LanguageId currentLanguageId = DetectCurrentLanguage();

        // Get or create translator for the current language
        ITranslator currentTranslator = GetOrCreateTranslatorForLanguage(currentLanguageId);

        // Delegate to the language-specific translator
        currentTranslator.StaticTranslateStringFromMdb(defaultTranslation, automationString, translatorId,
            ref translatedString);
    }

    /// <summary>
    ///     Gets or creates a language-specific translator with caching
    /// </summary>
    private ITranslator GetOrCreateTranslatorForLanguage(LanguageId languageId)
    {
        // Fast path: check cache first
        if (_translatorsByLanguage.TryGetValue(languageId, out ITranslator? cachedTranslator))
        {
            return cachedTranslator;
        }

        // Slow path: create and cache new translator
        lock (_cacheLock)
        {
            // Double-checked locking pattern
            if (_translatorsByLanguage.TryGetValue(languageId, out cachedTranslator))
            {
                return cachedTranslator;
            }

            using TranslationDbContext dbContext = _dbContextFactory();
            var translator = new EfTranslator(dbContext, languageId);
            _translatorsByLanguage[languageId] = translator;

            return translator;
        }
    }

    /// <summary>
    ///     Detects the current language from the current thread's culture using the database culture mapping
    /// </summary>
    private LanguageId DetectCurrentLanguage()
    {
        // Get current culture from the current thread
        string currentCulture = Thread.CurrentThread.CurrentCulture.Name; // Returns "fr-FR", "en-US", etc.

        // Use the database-providers culture mapping
        return _cultureMapper.GetLanguageIdFromCulture(currentCulture);
    }
}
