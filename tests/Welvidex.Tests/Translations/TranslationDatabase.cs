using Microsoft.EntityFrameworkCore;
using Welvidex.Updater.Translations.Data;
using Welvidex.Updater.Translations.Data.Models;

namespace Welvidex.Tests.Translations;

/// <summary>A translation database made by the test in a temporary SQLite file.</summary>
internal sealed class TranslationDatabase : IDisposable
{
    private readonly string _path = Path.Combine(Path.GetTempPath(), $"wvx-tr-{Guid.NewGuid():N}.adb");

    public TranslationDatabase()
    {
        using TranslationDbContext ctx = Create();
        ctx.Database.EnsureCreated();
        ctx.Languages.AddRange(
            Language(9, "ENG_INT", "en", true),
            Language(1036, "FR", "fr-FR", true),
            Language(1031, "DE", "de-DE", false));
        ctx.Strings.AddRange(
            Text(100, "Hello", "Bonjour", "Hallo", "NOT_ERASED"),
            Text(101, "Goodbye", "", "", "NOT_ERASED"),
            Text(102, "Old", "Vieux", "", "ERASED"));
        ctx.SaveChanges();
    }

    public TranslationDbContext Create() =>
        new(new DbContextOptionsBuilder<TranslationDbContext>().UseSqlite($"Data Source={_path};Pooling=False").Options);

    private static LanguageEntity Language(int id, string name, string culture, bool available) =>
        new() { IdLanguage = id, LanguageName = name, LanguageTitle = name, CultureCode = culture, Available = available };

    private static StringEntity Text(int id, string eng, string fr, string de, string erased)
    {
        var entity = new StringEntity { IdAutomation = id, ENG_INT = eng, FR = fr, DE = de, Erased = erased };
        foreach (var p in typeof(StringEntity).GetProperties().Where(p => p.PropertyType == typeof(string) && p.GetValue(entity) is null))
        {
            p.SetValue(entity, p.Name == "Comments" ? null : "");
        }
        return entity;
    }

    public void Dispose() => File.Delete(_path);
}
