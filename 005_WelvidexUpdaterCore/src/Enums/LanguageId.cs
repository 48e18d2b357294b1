namespace Welvidex.Updater.Core.Enums
{
    /// <summary>
    /// Windows LANGID values (LCID) for all AutoCAD verticals supported by Welvidex.
    /// </summary>
    /// <remarks>
    /// EnglishInternational uses the parent language constant (LANG_ENGLISH = 9);
    /// all other members use the full Windows LCID decimal value.
    /// </remarks>
    public enum LanguageId
    {
        /// <summary>
        /// English (International/Generic): LANG_ENGLISH (9)
        /// </summary>
        EnglishInternational = 9,

        /// <summary>Bulgarian (Bulgaria): 0x0402</summary>
        Bulgarian = 0x0402,                // 1026 → LCID: 1026

        /// <summary>Catalan (Spain): 0x0403</summary>
        Catalan = 0x0403,                  // 1027 → LCID: 1027

        /// <summary>Chinese (Taiwan, Traditional): 0x0404</summary>
        ChineseTraditional = 0x0404,       // 1028 → LCID: 1028

        /// <summary>Czech (Czech Republic): 0x0405</summary>
        Czech = 0x0405,                    // 1029 → LCID: 1029

        /// <summary>German (Germany): 0x0407</summary>
        German = 0x0407,                   // 1031 → LCID: 1031

        /// <summary>English (United States): 0x0409</summary>
        EnglishUS = 0x0409,                // 1033 → LCID: 1033

        /// <summary>Spanish (Spain): 0x040A</summary>
        Spanish = 0x040A,                  // 1034 → LCID: 1034

        /// <summary>French (France): 0x040C</summary>
        French = 0x040C,                   // 1036 → LCID: 1036

        /// <summary>Italian (Italy): 0x0410</summary>
        Italian = 0x0410,                  // 1040 → LCID: 1040

        /// <summary>Japanese (Japan): 0x0411</summary>
        Japanese = 0x0411,                 // 1041 → LCID: 1041

        /// <summary>Korean (Korea, Extended Wansung): 0x0412</summary>
        Korean = 0x0412,                   // 1042 → LCID: 1042

        /// <summary>Dutch (Netherlands): 0x0413</summary>
        Dutch = 0x0413,                    // 1043 → LCID: 1043

        /// <summary>Polish (Poland): 0x0415</summary>
        Polish = 0x0415,                   // 1045 → LCID: 1045

        /// <summary>Portuguese (Brazil): 0x0416</summary>
        PortugueseBrazil = 0x0416,         // 1046 → LCID: 1046

        /// <summary>Romanian (Romania): 0x0418</summary>
        Romanian = 0x0418,                 // 1048 → LCID: 1048

        /// <summary>Russian (Russia): 0x0419</summary>
        Russian = 0x0419,                  // 1049 → LCID: 1049

        /// <summary>Slovak (Slovakia): 0x041B</summary>
        Slovak = 0x041B,                   // 1051 → LCID: 1051

        /// <summary>Turkish (Turkey): 0x041F</summary>
        Turkish = 0x041F,                  // 1055 → LCID: 1055

        /// <summary>Chinese (PRC, Simplified): 0x0804</summary>
        ChineseSimplified = 0x0804,        // 2052 → LCID: 2052

        /// <summary>English (United Kingdom): 0x0809</summary>
        EnglishUK = 0x0809,                // 2057 → LCID: 2057

        /// <summary>Portuguese (Portugal): 0x0816</summary>
        Portuguese = 0x0816,               // 2070 → LCID: 2070

        /// <summary>French (Canada): 0x0C0C</summary>
        FrenchCanadian = 0x0C0C,           // 3084 → LCID: 3084
    }
}
