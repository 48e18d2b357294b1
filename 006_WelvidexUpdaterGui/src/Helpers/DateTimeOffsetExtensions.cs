using Welvidex.Updater.Translations;

namespace Welvidex.Updater.Gui.Helpers;

internal static class DateTimeOffsetExtensions
{
    /// <summary>
    /// A date as the pages show it: relative to now for the last week, else the local date.
    /// </summary>
    public static string ToFormattedString(this DateTimeOffset value, DateTimeOffset now, ITranslator translator)
    {
        var days = (now.Date - value.ToLocalTime().Date).Days;
        var text = value.ToLocalTime().ToString("d");
        if (days == 0)
        {
            translator.StaticTranslateString("Today", ref text);
        }
        else if (days == 1)
        {
            translator.StaticTranslateString("Yesterday", ref text);
        }

        return text;
    }
}
