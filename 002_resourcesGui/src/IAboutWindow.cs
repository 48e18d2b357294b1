using Welvidex.Common.About;
using System.Collections.Generic;

namespace resourcesGui
{
    /// <summary>
    /// It's an "interface" for the About window, in reality it could be a class.
    /// Properties of this class are used in order to setup the license feature of the About window.
    /// It's up to the window to read and display these properties in the correct way.
    /// </summary>
    public interface IAboutWindow
    {
        // The name of the application.
        void SetApplicationName(string applicationName);

        // BuildNumber & BuildDate.
        void SetBuildInfo(string buildNumber, string buildData);

        // Logo picture filename.
        void SetLogoPicture(string filenameLogo);

        // Icon filename.
        void SetIcon(string filenameIcon);

        // The copyright string.
        void SetCreditsContent(string copyright);

        // List of feature information.
        void SetListFeatures(List<pairFeatureInfo> features);

        // List of requested components.
        void SetListComponents(List<Component> components);

        // Trigger the window.
        bool? TriggerShowDialog();
    }
}
