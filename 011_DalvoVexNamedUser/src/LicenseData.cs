namespace DalvoVex.NamedUser
{
    /// <summary>
    /// A named-user licence assigned to the user: its activation key and serial number.
    /// </summary>
    public class LicenseData
    {
        public string activationId;
        public string serialNumber;
    }
}
