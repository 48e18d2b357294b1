using Welvidex.Updater.Translations.Data;

namespace Welvidex.Updater.Translations;

/// <summary>
///     Maps culture codes (e.g. "fr", "fr-FR", "en", "en-US") to <see cref="LanguageId" /> values
///     using the data from the translation database.
///     The mapping supports both exact matches (e.g. "fr-FR") and generic fall-back to the base culture
///     (e.g. "fr") if no region-specific mapping exists.
/// </summary>
internal class CultureToLanguageMapper
{
    private readonly Dictionary<string, LanguageId> _cultureToLanguageMap;
    private bool _isInitialized;
    private readonly object _lock = new();

    /// <summary>
    ///     Creates the mapper using a database context factory to build the culture → language mapping.
    /// </summary>
    public CultureToLanguageMapper(Func<TranslationDbContext> dbContextFactory)
    {
        _cultureToLanguageMap = new(StringComparer.OrdinalIgnoreCase);
        Initialize(dbContextFactory);
    }

    /// <summary>
    ///     Initializes the culture to language mapping from database.
    /// </summary>
    private void Initialize(Func<TranslationDbContext> dbContextFactory)
    {
        if (_isInitialized)
        {
            return;
        }

        lock (_lock)
        {
            if (_isInitialized)
            {
                return;
            }

            try
            {
                LoadCultureMappings(dbContextFactory);
                _isInitialized = true;
            }
            catch
            {
                // Fallback to default mapping if database is not available
                _cultureToLanguageMap["en"] = LanguageId.EnglishInternational;
                _isInitialized = true;
            }
        }
    }

    /// <summary>
    ///     Gets the LanguageId for a given culture code.
    ///     Supports both exact matches (fr-FR) and base language fallback (fr).
    /// </summary>
    public LanguageId GetLanguageIdFromCulture(string culture)
    {
        if (string.IsNullOrEmpty(culture))
        {
            return LanguageId.EnglishInternational;
        }

        // If we have no mapping data loaded, return default
        if (_cultureToLanguageMap.Count == 0)
        {
            return LanguageId.EnglishInternational;
        }

        // Direct lookup first (handles both exact import culture like fr-CA and generic culture like fr)
        if (_cultureToLanguageMap.TryGetValue(culture, out LanguageId language))
        {
            return language;
        }

        // Fallback: if there's a dash, try to resolve by the base culture (e.g. "fr" for "fr-BE")
        string[] parts = culture.Split('-');
        if (parts.Length > 1 && _cultureToLanguageMap.TryGetValue(parts[0], out LanguageId baseLanguage))
        {
            return baseLanguage;
        }

        return LanguageId.EnglishInternational;
    }

    /// <summary>
    ///     Loads culture mappings from the database Languages table using the CultureCode column.
    /// </summary>
    private void LoadCultureMappings(Func<TranslationDbContext> dbContextFactory)
    {
        using TranslationDbContext dbContext = dbContextFactory();
        List<Data.Models.LanguageEntity> languages = dbContext.Languages.ToList();

        foreach (Data.Models.LanguageEntity? language in languages)
        {
            if (string.IsNullOrEmpty(language.CultureCode))
            {
                continue;
            }

            if (!Enum.IsDefined(typeof(LanguageId), language.IdLanguage))
            {
                continue;
            }

            _cultureToLanguageMap[language.CultureCode] = (LanguageId)language.IdLanguage;
        }

        AddBaseCultureMappings();
    }

    /// <summary>
    ///     Adds mappings for base cultures if they don't already exist.
    /// </summary>
    private void AddBaseCultureMappings()
    {
        if (_cultureToLanguageMap.Count == 0)
        {
            return;
        }

        // Track newly added base cultures so they can be considered in subsequent iterations
        Dictionary<string, LanguageId> newBaseMappings = new(StringComparer.OrdinalIgnoreCase);

        foreach (KeyValuePair<string, LanguageId> kvp in _cultureToLanguageMap)
        {
            string[] parts = kvp.Key.Split('-');
            if (parts.Length <= 1)
            {
                continue;
            }

            string baseCulture = parts[0];

            // Only add base culture mapping if it doesn't already exist
            // and we haven't added a newly generated base culture with the same key
            if (!_cultureToLanguageMap.ContainsKey(baseCulture) && !newBaseMappings.ContainsKey(baseCulture))
            {
                newBaseMappings[baseCulture] = kvp.Value;
            }
        }

        // Merge the newly generated base-culture mappings
        foreach (KeyValuePair<string, LanguageId> kvp in newBaseMappings)
        {
            _cultureToLanguageMap[kvp.Key] = kvp.Value;
        }
    }
}
