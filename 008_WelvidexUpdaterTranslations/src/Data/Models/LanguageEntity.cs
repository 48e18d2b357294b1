/*
 * Holds one Languages table row; the context's query filter hides rows whose Available is false.
 */
namespace Welvidex.Updater.Translations.Data.Models;

internal class LanguageEntity
{
    public int IdLanguage { get; set; }
    public string LanguageName { get; set; }
    public string LanguageTitle { get; set; }
    public string CultureCode { get; set; }
    public bool Available { get; set; }
}
