namespace Welvidex.Updater.Service;

/// <summary>
/// Stands where the code hides its own strings (<c>DecodeString("", id)</c>). Nothing is decoded: the call hands
/// back the text it is given, so the hidden strings stay hidden.
/// </summary>
internal static class EmbeddedStringDecoder
{
    public static string DecodeString(string text, int id) => text;
}
