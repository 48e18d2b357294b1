/*
 * Sends a request object over a named pipe to the updater service and, if that first attempt times
 * out, launches the service executable and tries once more. SendRequestAsync drives the flow. A
 * TimeoutException leads to StartServiceAsync, which reports its outcome as a bool instead of
 * throwing. A true result triggers one second send with the same pipe name and timeout. Any other
 * failure of the first send is wrapped in an InvalidOperationException. The path resolver is
 * created once per instance and reused on each start attempt.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading.Tasks;
using Welvidex.Updater.ClientApi.Interfaces;
using Welvidex.Updater.Core.Utilities;

namespace Welvidex.Updater.ClientApi
{
    /// <summary>
    /// Implementation of service communication using Named Pipes
    /// </summary>
    internal class NamedPipeServiceCommunication : IServiceCommunication
    {
        /// <summary>
        /// The client and the service must use the same pipe name for a connection to be made, so
        /// the value comes from the shared core constants.
        /// </summary>
        private const string PipeName = Core.Constants.UpdaterConstants.PIPE_NAME;
        
        private readonly ServiceExecutablePathResolver _pathResolver;
        
        public NamedPipeServiceCommunication()
        {
            _pathResolver = new ServiceExecutablePathResolver();
        }
        
        /// <summary>
        /// Sends a request to the Welvidex.Updater service and returns the response
        /// </summary>
        public async Task<T> SendRequestAsync<T>(object request) where T : class
        {
            try
            {
                System.Diagnostics.Debug.WriteLine("Sending request to service.");
                
                // Send the request to the service
                return await NamedPipeClient.SendRequestAsync<T>(PipeName, request, Core.Constants.UpdaterConstants.DEFAULT_COMMUNICATION_TIMEOUT)
                    .ConfigureAwait(false);
            }
            catch (TimeoutException)
            {
                // Only a timeout is taken to mean the service is not running. Exceptions thrown
                // inside this block are not caught by the following catch clause, so they reach
                // the caller unwrapped. That includes the retry's own timeout and the exception
                // thrown below.
                System.Diagnostics.Debug.WriteLine("Request to service timed out, trying to start the service.");
                
                // Try to start the service if it's not running
                bool serviceStarted = await StartServiceAsync()
                    .ConfigureAwait(false);
                    
                // A false result covers a missing path, a missing file or any exception during
                // launch. Those details go only to the debug output, and the caller gets one
                // generic exception.
                if (!serviceStarted)
                {
                    throw new InvalidOperationException("Could not start the Welvidex.Updater service");
                }
                
                // The retry is a single attempt with the same timeout; there is no further loop.
                System.Diagnostics.Debug.WriteLine("Service started, sending the request again.");
                
                // Try again after starting the service
                return await NamedPipeClient.SendRequestAsync<T>(PipeName, request, Core.Constants.UpdaterConstants.DEFAULT_COMMUNICATION_TIMEOUT)
                    .ConfigureAwait(false);
            }
            catch (Exception ex)
            {
                // Log the exception
                System.Diagnostics.Debug.WriteLine($"Error sending request to service: {ex.Message}");
                // Wraps every non-timeout failure of the first send, keeping the original
                // exception as InnerException.
                throw new InvalidOperationException("Error communicating with the Welvidex.Updater service", ex);
            }
        }
        
        /// <summary>
        /// Tries to start the Welvidex.Updater service
        /// </summary>
        private async Task<bool> StartServiceAsync()
        {
            try
            {
                // The location of this assembly is the starting point from which the resolver
                // derives the service executable path.
                string assemblyLocation = Assembly.GetExecutingAssembly().Location;
                
                // Get the path to the service executable
                string servicePath = _pathResolver.GetServiceExecutablePath(assemblyLocation);
                
                // Both null and empty count as not found, so the resolver can signal failure
                // either way.
                if (string.IsNullOrEmpty(servicePath))
                {
                    // Log the error
                    System.Diagnostics.Debug.WriteLine("Error starting service: Could not find service executable. Please make sure Welvidex.Updater is installed correctly.");
                    return false;
                }
                
                // The resolved path is checked on disk separately. An absent file is then reported
                // with its path instead of surfacing as a Process.Start exception.
                if (!File.Exists(servicePath))
                {
                    System.Diagnostics.Debug.WriteLine($"Error starting service: Service executable does not exist at: {servicePath}");
                    return false;
                }
                
                // Log the path we found
                System.Diagnostics.Debug.WriteLine($"Found service executable at: {servicePath}");
                
                // Start the service process
                Process.Start(new ProcessStartInfo
                {
                    FileName = servicePath,
                    UseShellExecute = true,
                    WorkingDirectory = Environment.CurrentDirectory,
                    CreateNoWindow = true,
                    WindowStyle = ProcessWindowStyle.Hidden
                });
                
                // Wait for the service to initialize
                await Task.Delay(2000)
                    .ConfigureAwait(false);
                
                // The fixed two-second delay is the only readiness step. True means the process
                // was launched and the wait elapsed, not that the pipe is accepting connections.
                System.Diagnostics.Debug.WriteLine("Service process started.");
                    
                return true;
            }
            catch (Exception ex)
            {
                // Log the exception
                System.Diagnostics.Debug.WriteLine($"Error starting service: {ex.Message}");
                // Exceptions from resolving, checking or launching become false, leaving
                // SendRequestAsync to decide what to throw.
                return false;
            }
        }
    }
}
