/*
 * Offers synchronous calls to register and unregister products with the updater service. Each call
 * validates its arguments, converts the public version and strategy types to core model types, and
 * builds a request stamped with this client library's assembly version. The request is then sent
 * through an IServiceCommunication. Every failure is reported as false rather than thrown: bad
 * input, a conversion exception, a communication error or an unsuccessful response. The public
 * constructor wires in the named-pipe transport, while the internal one accepts any transport
 * implementation.
 */
using System;
using System.Linq;
using Welvidex.Updater.ClientApi.Interfaces;
using Welvidex.Updater.Core.Models;

namespace Welvidex.Updater.ClientApi
{
    /// <summary>
    /// Public API for Welvidex.Updater service integration
    /// </summary>
    public class WelvidexUpdaterApi
    {
        private readonly IServiceCommunication _serviceCommunication;
        /// <summary>
        /// Read once at construction from this library's assembly and passed to every request
        /// constructor, so each request carries the client API version.
        /// </summary>
        private readonly Core.Models.FullVersion _clientVersion;
        
        public WelvidexUpdaterApi() : this(new NamedPipeServiceCommunication())
        {
        }
        
        /// <summary>
        /// A null transport is stored as is. Sending then throws inside ExecuteServiceRequest, and
        /// the call returns false.
        /// </summary>
        internal WelvidexUpdaterApi(IServiceCommunication serviceCommunication)
        {
            _serviceCommunication = serviceCommunication;
            _clientVersion = Core.Utilities.VersionHelper.GetFullVersionFromAssembly(typeof(WelvidexUpdaterApi).Assembly);
        }
        
        /// <summary>
        /// Registers a product with the Welvidex.Updater service
        /// </summary>
        public bool Register(
            string productName,
            string displayName,
            FullVersion version,
            string anchorFilePath,
            bool isComponent = false,
            UpdateStrategy updateStrategy = UpdateStrategy.Major,
            bool force = false)
        {
            // The anchor file must already exist at registration time. Enum.IsDefined rejects
            // integers cast to UpdateStrategy that match no declared member. The displayName is
            // not checked because it falls back to productName below.
            if (string.IsNullOrEmpty(productName) || 
                string.IsNullOrEmpty(anchorFilePath) ||
                !System.IO.File.Exists(anchorFilePath) ||
                !Enum.IsDefined(typeof(UpdateStrategy), updateStrategy))
            {
                return false;
            }
            
            // Convert the ClientApi types to Models types
            Core.Models.FullVersion modelVersion = null;
            try
            {
                // Any exception from the conversion, like a null result, is reported as false.
                modelVersion = version.ToCore();
            }
            catch
            {
                return false;
            }
            
            if (modelVersion == null)
            {
                return false;
            }
            
            // GetFullPath resolves a relative anchor path against the caller's current working
            // directory, so the service receives an absolute path. RegisteredAt is taken in UTC.
            var productRegistration = new ProductRegistration
            {
                Name = productName,
                DisplayName = string.IsNullOrEmpty(displayName) ? productName : displayName,
                Version = modelVersion,
                RegisteredAt = DateTimeOffset.UtcNow,
                UpdateStrategy = updateStrategy.ToCore(),
                AnchorFilePath = System.IO.Path.GetFullPath(anchorFilePath),
                IsComponent = isComponent
            };
            
            var request = new RegisterProductRequest(_clientVersion)
            {
                ProductInfo = productRegistration,
                Force = force
            };
            
            return ExecuteServiceRequest(request);
        }
        
        /// <summary>
        /// Unregisters a product from the Welvidex.Updater service
        /// </summary>
        public bool Unregister(string productName, PartialVersion version, bool force = false)
        {
            // Only the name is checked here; the version is validated solely by its conversion.
            if (string.IsNullOrEmpty(productName))
            {
                return false;
            }
            
            // Convert the ClientApi types to Models types
            Core.Models.PartialVersion modelVersion = null;
            try
            {
                modelVersion = version.ToCore();
            }
            catch
            {
                return false;
            }
            
            if (modelVersion == null)
            {
                return false;
            }
            
            var request = new UnregisterProductRequest(_clientVersion)
            {
                ProductName = productName,
                Version = modelVersion,
                Force = force
            };
            
            return ExecuteServiceRequest(request);
        }
        
        /// <summary>
        /// Executes a service request
        /// </summary>
        private bool ExecuteServiceRequest<TRequest>(TRequest request) where TRequest : class
        {
            // GetResult blocks the calling thread until the asynchronous send completes. It
            // rethrows the original exception rather than an AggregateException.
            try
            {
                // Send the request to the service
                var response = _serviceCommunication.SendRequestAsync<ServiceResponse>(request).GetAwaiter().GetResult();
                // A null response makes this line throw, and the catch below turns that into
                // false.
                return response.Success;
            }
            catch
            {
                // Every exception is swallowed, including the transport's
                // InvalidOperationException. Callers therefore cannot tell a service that could
                // not be reached from a request that was rejected.
                return false;
            }
        }
    }
}
