using System.Collections.Generic;
using Newtonsoft.Json;

namespace DalvoVex.NamedUser
{
    /// <summary>
    /// Untyped result envelope; errorCode starts at -1 and errorMessage at empty, so a caller can
    /// tell whether anything set them.
    /// </summary>
    public class Response
    {
        public bool success;
        public object data;
        public int errorCode = -1;
        public string errorMessage = string.Empty;
    }
    /// <summary>
    /// Common envelope of every service reply: a success flag plus an error object, which may be
    /// absent when the call succeeds.
    /// </summary>
    public class BaseResponse
    {
        [JsonProperty("success")]
        public bool Success { get; set; }

        [JsonProperty("error")]
        public ResponseError Error { get; set; }
    }

    public class ResponseError
    {
        [JsonProperty("errorType")]
        public string ErrorType { get; set; }

        [JsonProperty("code")]
        public int Code { get; set; }

        [JsonProperty("message")]
        public string Message { get; set; }

        /// <summary>
        /// Left as object so any JSON shape the service sends here still deserializes.
        /// </summary>
        [JsonProperty("data")]
        public object Data { get; set; }
    }

    public class LicenseResult
    {
        /// <summary>
        /// Gets or sets the activation key.
        /// </summary>
        /// <value>
        /// The activation key.
        /// </value>
        [JsonProperty("activationKey")]
        public string ActivationKey { get; set; }

        /// <summary>
        /// Gets or sets the serial number.
        /// </summary>
        /// <value>
        /// The serial number.
        /// </value>
        [JsonProperty("serialNumber")]
        public string SerialNumber { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [license is active].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [license is active]; otherwise, <c>false</c>.
        /// </value>
        [JsonProperty("licenseIsActive")]
        public bool LicenseIsActive { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [user license is active].
        /// </summary>
        /// <value>
        ///   <c>true</c> if [user license is active]; otherwise, <c>false</c>.
        /// </value>
        [JsonProperty("userLicenseIsActive")]
        public bool UserLicenseIsActive { get; set; }
    }

    /// <summary>
    /// Result is nullable so a reply without "result" (typically a failure) reads as null rather
    /// than false.
    /// </summary>
    public class IsLicenseActivatedResponse : BaseResponse
    {
        [JsonProperty("result")]
        public bool? Result { get; set; }
    }

    /// <summary>
    /// Nullable so a missing limit is not mistaken for a limit of zero devices.
    /// </summary>
    public class MaxNumberOfDevicesResponse : BaseResponse
    {
        [JsonProperty("result")]
        public int? Result { get; set; }
    }

    public class CanFlushDevicesResponse : BaseResponse
    {
        [JsonProperty("result")]
        public bool? Result { get; set; }
    }

    /// <summary>
    /// Nullable for the same reason as the device limit: absent is not zero.
    /// </summary>
    public class DevicesFlushIntervalResponse : BaseResponse
    {
        [JsonProperty("result")]
        public int? Result { get; set; }
    }

    /// <summary>
    /// Both values are whole seconds, for example 300 and 60 for a five-minute timeout with a
    /// heartbeat every minute.
    /// </summary>
    public class SessionTimingResult
    {
        [JsonProperty("sessionTimeoutInSeconds")]
        public int SessionTimeoutInSeconds { get; set; }

        [JsonProperty("heartbeatIntervalInSeconds")]
        public int HeartbeatIntervalInSeconds { get; set; }
    }
    public class SessionTimingResponse : BaseResponse
    {
        [JsonProperty("result")]
        public SessionTimingResult Result { get; set; }
    }

    /// <summary>
    /// Tells the caller whether earlier processes of this user must be removed after sign-in.
    /// </summary>
    public class SessionSignInResult
    {
        [JsonProperty("removeOldProcessesIsRequired")]
        public bool RemoveOldProcessesIsRequired { get; set; }
    }

    public class SessionSignInResponse : BaseResponse
    {
        [JsonProperty("result")]
        public SessionSignInResult Result { get; set; }
    }

    public class CheckSessionResponse : BaseResponse
    {
        [JsonProperty("result")]
        public bool? Result { get; set; }
    }

    /// <summary>
    /// Internal: the license list is only parsed inside this assembly; Result may hold several
    /// licenses.
    /// </summary>
    internal class LicensesResponse : BaseResponse
    {
        [JsonProperty("result")]
        public List<LicenseResult> Result { get; set; }
    }
}
