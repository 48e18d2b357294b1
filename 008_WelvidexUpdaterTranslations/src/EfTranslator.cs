/*
 * Translates automation strings for one language by loading, at construction, every visible row of
 * the Automations table into a dictionary keyed by IdAutomation. The constructor first reads the
 * language's LanguageName from the Languages table, uses it as a case-insensitive StringEntity
 * property name, then reads that property from each row and leaves empty values out. Lookups never
 * touch the database afterwards, so the passed context is needed only during construction.
 */
using System.Reflection;
using Welvidex.Updater.Translations.Data;
using Welvidex.Updater.Translations.Data.Models;
using Microsoft.EntityFrameworkCore;

namespace Welvidex.Updater.Translations;

internal class EfTranslator : ITranslator
{
    private readonly Dictionary<int, string> _translationCache;
    private readonly LanguageId _languageId;
    /// <summary>
    /// Null when the column name matches no public StringEntity property; the cache then stays
    /// empty and every lookup returns the default text.
    /// </summary>
    private readonly PropertyInfo? _languageProperty;

    public EfTranslator(TranslationDbContext dbContext, LanguageId languageId)
    {
        _languageId = languageId;
        _translationCache = [];
        var languageColumnName = GetLanguageColumnNameFromDatabase(dbContext, languageId);
        _languageProperty = typeof(Data.Models.StringEntity).GetProperty(languageColumnName,
            BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
        LoadTranslations(dbContext);
    }

    public void StaticTranslateString(string defaultTranslation, ref string translatedString)
    {
        translatedString = defaultTranslation;
    }

    public void StaticTranslateStringFromMdb(string defaultTranslation, string automationString, long translatorId,
        ref string translatedString)
    {
        // Skips the first character, so "A42" gives id 42; an empty automationString throws here,
        // and a non-numeric remainder or an uncached id falls through to the default.
        if (int.TryParse(automationString[1..], out int automationId))
        {
            if (_translationCache.TryGetValue(automationId, out string? cachedTranslation))
            {
                translatedString = cachedTranslation;
                return;
            }
        }

        translatedString = defaultTranslation;
    }

    private static string GetLanguageColumnNameFromDatabase(TranslationDbContext dbContext, LanguageId languageId)
    {
        try
        {
            // Get the language name from the Languages table
            Data.Models.LanguageEntity? languageEntity = dbContext.Languages.AsNoTracking()
                .FirstOrDefault(l => l.IdLanguage == (int)languageId);
            if (languageEntity is not null && !string.IsNullOrEmpty(languageEntity.LanguageName))
            {
                return languageEntity.LanguageName;
            }
        }
        catch
        {
            // Fallback if database query fails
        }

        // Used when the language row is missing, its name is empty, or the query throws.
        return "ENG_INT";
    }

    private void LoadTranslations(TranslationDbContext dbContext)
    {
        try
        {
            List<StringEntity> entities = dbContext.Strings.AsNoTracking().ToList();
            foreach (StringEntity? entity in entities)
            {
                var translation = GetTranslationFromEntity(entity);
                if (!string.IsNullOrEmpty(translation))
                {
                    _translationCache[entity.IdAutomation] = translation;
                }
            }
        }
        catch
        {
            // Silent failure for database loading issues
        }
    }

    /// <summary>
    /// Returns null for a missing or non-string property and for empty values, so those rows fall
    /// back to the default text.
    /// </summary>
    private string? GetTranslationFromEntity(StringEntity entity)
    {
        try
        {
            if (_languageProperty is not null && _languageProperty.PropertyType == typeof(string))
            {
                var value = _languageProperty.GetValue(entity) as string;
                if (!string.IsNullOrEmpty(value))
                {
                    return value;
                }
            }
        }
        catch
        {
            // Silent failure for property access issues
        }

        return null;
    }
}
