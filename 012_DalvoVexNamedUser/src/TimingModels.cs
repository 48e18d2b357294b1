/*
 * Envelope whose result carries two integer durations in seconds: a session timeout and a
 * heartbeat interval.
 */
using Newtonsoft.Json;

namespace DalvoVex.NamedUser
{
    public class SessionTimingResponse : BaseResponse
    {
        #region Properties.

        [JsonProperty("result")]
        public SessionTimingResult Result { get; set; }
        #endregion
    }

    public class SessionTimingResult
    {
        #region Properties.

        /// <summary>
        /// Non-nullable ints, so an absent field deserializes as 0 rather than null.
        /// </summary>
        [JsonProperty("sessionTimeoutInSeconds")]
        public int SessionTimeoutInSeconds { get; set; }

        [JsonProperty("heartbeatIntervalInSeconds")]
        public int HeartbeatIntervalInSeconds { get; set; }
        #endregion
    }
}
