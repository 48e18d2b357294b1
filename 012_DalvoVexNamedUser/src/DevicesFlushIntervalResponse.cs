/*
 * Envelope plus a nullable integer result, left null when JSON omits it.
 */
using Newtonsoft.Json;

namespace DalvoVex.NamedUser
{
    public class DevicesFlushIntervalResponse : BaseResponse
    {
        #region Properties.

        [JsonProperty("result")]
        public int? Result { get; set; }
        #endregion
    }
}
