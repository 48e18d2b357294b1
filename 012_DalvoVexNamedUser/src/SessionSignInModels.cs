/*
 * Envelope whose result is a nested object holding one flag; if the result object is missing,
 * Result stays null.
 */
using Newtonsoft.Json;

namespace DalvoVex.NamedUser
{
    public class SessionSignInResponse : BaseResponse
    {
        #region Properties.

        [JsonProperty("result")]
        public SessionSignInResult Result { get; set; }

        #endregion
    }

    public class SessionSignInResult
    {
        #region Properties.
        /// <summary>
        /// A plain bool, so an absent field reads as false.
        /// </summary>
        [JsonProperty("removeOldProcessesIsRequired")]
        public bool RemoveOldProcessesIsRequired { get; set; }
        #endregion
    }
}
