namespace resourcesGui
{
    /// <summary>
    /// Used to translate the string.
    /// </summary>
    public interface ITranslator
    {
        /// <summary>
        /// Translates a string.
        /// </summary>
        /// <param name="stringId">The ID of the string to translate.</param>
        /// <param name="fallbackString">The string to return if the translation fails (required).</param>
        /// <returns>The translated string or the fallback one.</returns>
        string Translate(TranslatableStringIds stringId, string fallbackString = "");
    }
}
