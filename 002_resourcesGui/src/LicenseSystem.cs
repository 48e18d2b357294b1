namespace resourcesGui
{
    // This enumeration has to be the same as the one in the c++ file CLicenseSettings.h
    public enum LicenseSystem
    {
        /// <summary>
        /// Unknown is 0, so an uninitialised license system reads as Unknown.
        /// </summary>
        Unknown = 0,
        Cryptlex = 1,
        Flex = 2,
        Qlm = 3,
        Welroza = 4
    }
}
