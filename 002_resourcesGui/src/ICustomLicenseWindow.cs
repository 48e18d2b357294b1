namespace resourcesGui
{
    /// <summary>
    /// It's an "interface" for the Custom License window, in reality it could be a class.
    /// </summary>
    public interface ICustomLicenseWindow
    {
        // Trigger the window.
        bool? TriggerShowDialog();
    }
}
