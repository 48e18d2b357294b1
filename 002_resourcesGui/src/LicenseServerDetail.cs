namespace resourcesGui
{
    /// <summary>
    /// One licence server as the host's IGatherData lists it. The library reads no member of it.
    /// </summary>
    public class LicenseServerDetail
    {
    }
}
