/*
 * Adds a nullable boolean result to the envelope; absent in JSON means null.
 */
using Newtonsoft.Json;

namespace DalvoVex.NamedUser
{
    public class CheckSessionResponse : BaseResponse
    {
        #region Properties.

        [JsonProperty("result")]
        public bool? Result { get; set; }
        #endregion
    }
}
