namespace resourcesGui.WelvidexLicenseWizard
{
    /// <summary>
    /// Status codes of the Cryptlex activation library that the wizard tells apart; the host hands
    /// them back as the errorId of the activation calls.
    /// </summary>
    public enum CryptlexActivationErrorIds
    {
        LA_OK = 0,
        LA_E_RELEASE_VERSION_NOT_ALLOWED = 77
    }
}
