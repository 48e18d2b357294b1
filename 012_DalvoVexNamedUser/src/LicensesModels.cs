/*
 * Maps a reply whose result is a list of license entries, each holding an activation key, a serial
 * number and two separate active flags.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace DalvoVex.NamedUser
{
    public class LicenseResult
    {
        #region Properties.

        [JsonProperty("activationKey")]
        public String ActivationKey { get; set; }

        [JsonProperty("serialNumber")]
        public String SerialNumber { get; set; }

        /// <summary>
        /// Both flags are plain bools, so a missing field reads as false rather than null.
        /// </summary>
        [JsonProperty("licenseIsActive")]
        public Boolean LicenseIsActive { get; set; }

        [JsonProperty("userLicenseIsActive")]
        public Boolean UserLicenseIsActive { get; set; }
        #endregion
    }

    internal class LicensesResponse : BaseResponse
    {
        #region Properties.

        /// <summary>
        /// Stays null, not empty, when the reply has no result list.
        /// </summary>
        [JsonProperty("result")]
        public List<LicenseResult> Result { get; set; }
        #endregion
    }
}
