/*
 * Gives supported languages their Windows locale identifiers (LCIDs). The enum is internal, so
 * these numbers are used only inside this assembly.
 */
namespace Welvidex.Updater.Translations
{
    internal enum LanguageId
    {
        /// <summary>
        /// 9 is the English primary-language number alone, with no region bits, unlike 1033
        /// (EnglishUS) or 2057 (EnglishUK).
        /// </summary>
        EnglishInternational = 9,
        Bulgarian = 1026,
        Catalan = 1027,
        ChineseTraditional = 1028,
        Czech = 1029,
        German = 1031,
        EnglishUS = 1033,
        Spanish = 1034, // For Spain
        French = 1036, // For France 
        Italian = 1040,
        Japanese = 1041,
        Korean = 1042,
        Dutch = 1043,
        Polish = 1045,
        PortugueseBrazil = 1046,
        Romanian = 1048,
        Russian = 1049,
        Slovak = 1051,
        Turkish = 1055,
        ChineseSimplified = 2052,
        EnglishUK = 2057,
        Portuguese = 2070,
        FrenchCanadian = 3084
    }
}
