namespace resourcesGui.WelvidexLicenseWizard
{
    public static class LicenseGUIManager
    {
        /// <summary>
        /// The host's manager translates the id (its Translate gets the fallback too); without a
        /// manager, or when it returns null, the fallback is used.
        /// </summary>
        public static string Translate(ILicenseWrapperManager licenseManager, TranslatableStringIds stringId, string fallbackString)
        {
            return licenseManager?.Translate((int)stringId, fallbackString) ?? fallbackString;
        }
    }
}
