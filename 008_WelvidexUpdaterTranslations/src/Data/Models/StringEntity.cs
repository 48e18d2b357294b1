/*
 * Holds one row of the Automations table: an integer key plus one string column per language,
 * which EfTranslator picks by name, ignoring case, using the LanguageName read from the Languages
 * table.
 */
namespace Welvidex.Updater.Translations.Data.Models;

internal class StringEntity
{
    /// <summary>
    /// Primary key, matched against the digits after the first character of an automation string.
    /// </summary>
    public int IdAutomation { get; set; }
    public string DEV { get; set; }
    public string ENG_INT { get; set; }
    public string BG { get; set; }
    public string CA { get; set; }
    public string CN_TW { get; set; }
    public string CZ { get; set; }
    public string DE { get; set; }
    public string ENG_US { get; set; }
    public string ES { get; set; }
    public string FR { get; set; }
    public string IT { get; set; }
    public string JP { get; set; }
    public string KO { get; set; }
    public string NL { get; set; }
    public string PL { get; set; }
    public string PT_BR { get; set; }
    public string RO { get; set; }
    public string RU { get; set; }
    public string SK { get; set; }
    public string TR { get; set; }
    public string CN { get; set; }
    public string ENG_UK { get; set; }
    public string PT { get; set; }
    public string FR_CA { get; set; }
    public string? Comments { get; set; }
    /// <summary>
    /// Rows are returned only when this equals "NOT_ERASED", because of the context's query filter.
    /// </summary>
    public string? Erased { get; set; }
}
