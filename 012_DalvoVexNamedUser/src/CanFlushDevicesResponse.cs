/*
 * Envelope plus a nullable boolean result, left null when JSON omits it.
 */
using Newtonsoft.Json;

namespace DalvoVex.NamedUser
{
    public class CanFlushDevicesResponse : BaseResponse
    {
        #region Properties.

        [JsonProperty("result")]
        public bool? Result { get; set; }
        #endregion
    }
}
