using System.Globalization;
using Welvidex.Updater.Translations;

namespace Welvidex.Tests.Translations;

public class TranslatorTests : IDisposable
{
    private readonly TranslationDatabase _db = new();

    public void Dispose() => _db.Dispose();

    private string Translate(ITranslator translator, string key)
    {
        string result = "";
        translator.StaticTranslateStringFromMdb("default text", key, (long)TranslatorId.eUpdaterCore, ref result);
        return result;
    }

    [Fact]
    public void TranslatesIntoTheUiCultureLanguageWithFallback()
    {
        var translator = new MultiLanguageEfTranslator(_db.Create, new CultureToLanguageMapper(_db.Create));
        CultureInfo saved = CultureInfo.CurrentCulture;
        try
        {
            CultureInfo.CurrentCulture = new CultureInfo("fr-FR");
            Assert.Equal("Bonjour", Translate(translator, "A100"));
            Assert.Equal("default text", Translate(translator, "A101")); // empty in French
            CultureInfo.CurrentCulture = new CultureInfo("en-US");
            Assert.Equal("Hello", Translate(translator, "A100"));
        }
        finally
        {
            CultureInfo.CurrentCulture = saved;
        }
    }

    [Fact]
    public void EfTranslator_FallsBackToDefaultOrEnglish()
    {
        using var ctx = _db.Create();
        var french = new EfTranslator(ctx, LanguageId.French);
        Assert.Equal("default text", Translate(french, "A999")); // unknown id
        Assert.Equal("default text", Translate(french, "100"));  // the first character is a prefix: "00" is id 0
        Assert.Equal("default text", Translate(french, "A102")); // erased row
        Assert.Throws<ArgumentOutOfRangeException>(() => Translate(french, ""));

        // A language that isn't available reads the English International column.
        using var ctx2 = _db.Create();
        Assert.Equal("Hello", Translate(new EfTranslator(ctx2, LanguageId.German), "A100"));

        string fixedResult = "";
        french.StaticTranslateString("static", ref fixedResult);
        Assert.Equal("static", fixedResult);
    }

    [Theory]
    [InlineData("fr-FR", 1036)]
    [InlineData("fr-BE", 1036)] // base culture
    [InlineData("fr", 1036)]
    [InlineData("de-DE", 9)] // not available
    [InlineData("xx", 9)]
    [InlineData("", 9)]
    public void MapsCultureToLanguage(string culture, int expected)
    {
        Assert.Equal((LanguageId)expected, new CultureToLanguageMapper(_db.Create).GetLanguageIdFromCulture(culture));
    }

    [Fact]
    public void MissingDatabaseMapsEverythingToEnglish()
    {
        var mapper = new CultureToLanguageMapper(() => throw new InvalidOperationException("no database"));
        Assert.Equal(LanguageId.EnglishInternational, mapper.GetLanguageIdFromCulture("fr-FR"));
    }
}
