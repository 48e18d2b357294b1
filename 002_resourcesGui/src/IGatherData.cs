using System.Collections.Generic;
using System.Linq;

namespace resourcesGui
{
    /// <summary>
    /// It's an "interface" for the gather data, in reality it could be a class.
    /// This class is used to expose to the c# GUI the c++ LicenseManager.
    /// </summary>
    public interface IGatherData
    {
        /// <summary>
        /// Gather data about the list of licenses from c++ class.
        /// </summary>
        /// <returns> List of Servers </returns>
        List<LicenseServerDetail> GetListLicenses();

        /// <summary>
        /// Gather data about the method selected between manual and automatically.
        /// </summary>
        /// <returns> radio state </returns>
        stateOptionAutoManual GetStatusAutomatically();

        /// <summary>
        /// Gather data about the current selected license.
        /// </summary>
        /// <returns> Current selected license </returns>
        string GetCurrentSerialNumber();

        /// <summary>
        /// Send the new selected license from user to c++.
        /// </summary>
        /// <param name="newAssignSN">new selected license. </param>
        void SetCurrentSerialNumber(string newAssignSN);

        /// <summary>
        /// Translate received string id from C++ to chosen language and format given for C#.
        /// </summary>
        ///
        /// <param name="idString"> (Required) The identifier string. </param>
        /// <returns>
        /// The prompt.
        /// </returns>
        string getPrompt(int idString);

        /// <summary>
        /// Gets the users.
        /// </summary>
        /// <returns>A list of user names.</returns>
        List<string> GetUsers();
    }
}
