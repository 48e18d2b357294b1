using System;

namespace Welvidex.Updater.Core.Attributes
{
    /// <summary>
    /// Attribute to specify the request type for API requests on response models
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = false, AllowMultiple = false)]
    internal class RequestTypeAttribute : Attribute
    {
        /// <summary>
        /// The API request type value to use in requests
        /// </summary>
        public string RequestType { get; }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="requestType">The request type value</param>
        public RequestTypeAttribute(string requestType)
        {
            RequestType = requestType;
        }
    }
}
