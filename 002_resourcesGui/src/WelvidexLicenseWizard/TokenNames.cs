namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Ids of the values asked from the host with ILicenseWrapperManager.GetToken; they have to be
    /// the same as the host's token ids.
    /// </summary>
    public enum TokenNames
    {
        /// <summary>
        /// Days left on the licence or trial, as text; negative once it has ended.
        /// </summary>
        REMAINING_DAYS = 0
    }
}
