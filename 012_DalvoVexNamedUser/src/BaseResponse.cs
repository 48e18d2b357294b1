/*
 * Json.NET-mapped envelope shared by the reply models: a success flag plus an error object
 * carrying type, numeric code, message and free-form data, left null when the JSON has no error
 * field.
 */
using DalvoVex.NamedUser;
using Newtonsoft.Json;
using System;

namespace DalvoVex.NamedUser
{
    /// <summary>
    ///     Listed as a base class for the model classes that receive direct response.
    /// </summary>
    public class BaseResponse
    {

        #region Properties
        [JsonProperty("success")]
        public Boolean Success { get; set; }

        [JsonProperty("error")]
        public ResponseError Error { get; set; }
        #endregion
    }
    public class ResponseError
    {
        #region Properties

        [JsonProperty("errorType")]
        public String ErrorType { get; set; }

        [JsonProperty("code")]
        public Int32 Code { get; set; }

        [JsonProperty("message")]
        public String Message { get; set; }

        /// <summary>
        /// Typed Object, so Json.NET fills it with whatever token arrives, such as a JObject for a
        /// JSON object.
        /// </summary>
        [JsonProperty("data")]
        public Object Data { get; set; }

        #endregion
    }
}
