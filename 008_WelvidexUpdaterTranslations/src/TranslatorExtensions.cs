namespace Welvidex.Updater.Translations;

/// <summary>
/// The call shapes the updater's service and GUI use, over <see cref="ITranslator.StaticTranslateStringFromMdb"/>:
/// the first argument is the string's key, the second the text used when the database holds no translation for it.
/// </summary>
public static class TranslatorExtensions
{
    public static void Translate(this ITranslator translator, string key, string defaultText, long translatorId, out string translated)
    {
        translated = Lookup(translator, key, defaultText, translatorId);
    }

    public static bool TryTranslate(this ITranslator translator, string key, string defaultText, long translatorId, out string translated)
    {
        translated = Lookup(translator, key, defaultText, translatorId);
        return !string.IsNullOrEmpty(translated);
    }

    public static bool TryTranslateStringKey(this ITranslator translator, string key, string defaultText, long translatorId, out string translated) =>
        translator.TryTranslate(key, defaultText, translatorId, out translated);

    public static bool GetMessage(this ITranslator translator, string headerKey, string messageKey, long translatorId, out string message) =>
        translator.TryTranslate(headerKey, messageKey, translatorId, out message);

    public static void SendStatusReport(this ITranslator translator, string key, string defaultText, long translatorId, ref string report)
    {
        report = Lookup(translator, key, defaultText, translatorId);
    }

    /// <summary>
    /// A text translated through the core database, the text itself when none is held.
    /// </summary>
    public static string Translate(this ITranslator translator, string text) =>
        Lookup(translator, text, text, (long)TranslatorId.eUpdaterCore);

    /// <summary>
    /// A translated format string filled with one argument.
    /// </summary>
    public static string Translate(this ITranslator translator, string key, object? argument) =>
        string.Format(translator.Translate(key), argument);

    private static string Lookup(ITranslator translator, string key, string defaultText, long translatorId)
    {
        var translated = defaultText;
        if (!string.IsNullOrEmpty(key))
        {
            translator.StaticTranslateStringFromMdb(defaultText, key, translatorId, ref translated);
        }

        return translated;
    }
}
