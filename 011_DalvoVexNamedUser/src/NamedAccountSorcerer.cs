/*
 * Wraps a user's sign-in, license lookup, session and device calls, and a local watcher process
 * behind one shared instance. Init must run first: it stores the two base URLs and the token
 * handler and builds the two B2C authenticators. Every HTTP helper reads a bearer token from the
 * token handler, and on a 401 it refreshes the token and retries once. The synchronous public
 * methods block on those async helpers and turn failures into null, false or an error Response.
 * The UMN and the process ID set on this instance go into the request bodies and queries, while
 * the static watcher methods send text commands over a named pipe.
 */
using DalvoVex.GAC;
using DalvoVex.NamedUser;
using Microsoft.Identity.Client;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Net.NetworkInformation;
using System.Reflection;
using System.Security.Authentication;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace DalvoVex.NamedUser
{
    /// <summary>
    /// Public methods return plain values, tuples or Response objects so callers never handle the
    /// async tasks directly; most network failures come back as null, false or a Response with
    /// success false rather than as exceptions.
    /// </summary>
    public class NamedAccountSorcerer
    {
        #region Singleton
        /// <summary>
        /// Created lazily on the first read of TheOneAndOnly; the private constructor makes that
        /// getter the only way to get an instance.
        /// </summary>
        private static NamedAccountSorcerer instance;
        public static NamedAccountSorcerer TheOneAndOnly
        {
            get
            {
                if (instance == null)
                {
                    instance = new NamedAccountSorcerer();
                }
                return instance;
            }
        }


        #endregion

        #region Properties
 
        public string UMN
        {
            get => umn;
            set => umn = value;
        }

        /// <summary>
        /// Null until Init has built the Advantage authenticator.
        /// </summary>
        public IPublicClientApplication App => advantageAuthenticator?.App;

        private string umn = string.Empty;


        private string advantageUrl = string.Empty;
        private string sessionsUrl = string.Empty;

        private NamedUserB2CAuthenticator advantageAuthenticator;
        private NamedUserB2CAuthenticator sessionsAuthenticator;

        /// <summary>
        /// Holds the current process ID as a decimal string, captured once in the constructor and
        /// sent in session bodies and to the watcher.
        /// </summary>
        private string processId = string.Empty;
        /// <summary>
        /// Set only after the watcher accepts the ID, so a failed registration is tried again on
        /// the next RegisterProcessId call.
        /// </summary>
        private bool processIdRegistered = false;

        private const string versionRoute = "/api/v1/";
        /// <summary>
        /// With retryIdx starting at 0, the first 401 raises it to 1 (1 &lt;= 1, so refresh and
        /// retry) and a second 401 raises it to 2, which stops. A request is therefore sent at most
        /// twice.
        /// </summary>
        private const int maxRetryCount = 1;

        // Helper to check initialization state
        public bool IsInitialized => tokenHandler != null;

        /// <summary>
        /// Supplies and refreshes the bearer token for every HTTP call; IsInitialized checks only
        /// this field, not the URLs or authenticators.
        /// </summary>
        private ITokenHandler tokenHandler;

        #endregion

        #region Constructors
        private NamedAccountSorcerer()
        {
            // Get the current process ID
            Process currentProcess = Process.GetCurrentProcess();
            if (currentProcess != null)
            {
                // The "G" format writes the ID as plain decimal digits, for example 4812 becomes
                // "4812".
                this.processId = currentProcess.Id.ToString("G");
            }
            else
            {
                this.processId = string.Empty;
            }
        }
        /// <summary>
        /// scopes must hold at least two entries: index 0 goes to the Advantage authenticator and
        /// index 1 to the sessions authenticator.
        /// </summary>
        public void Init(string clientId, string signUpSignInPolicy, string resetPasswordPolicy, string advantageUrl, string sessionsUrl, string[] scopes, ITokenHandler tokenHandler)
        {
            this.advantageUrl = advantageUrl;
            this.sessionsUrl = sessionsUrl;
            this.tokenHandler = tokenHandler;

            // The authenticators are built only on the first Init. A later Init replaces the URLs
            // and token handler but keeps the earlier clientId, policies and scopes.
            if (advantageAuthenticator == null)
            {
                advantageAuthenticator = new NamedUserB2CAuthenticator(clientId, signUpSignInPolicy, resetPasswordPolicy, scopes[0]);
            }
            if (sessionsAuthenticator == null)
            {
                sessionsAuthenticator = new NamedUserB2CAuthenticator(clientId, signUpSignInPolicy, resetPasswordPolicy, scopes[1]);
            }
        }
        #endregion


        #region Authentication
        /// <summary>
        /// Blocks the caller until AuthenticateAsync finishes on a dedicated thread. Any exception
        /// comes back wrapped in an AggregateException from RunIsolated.
        /// </summary>
        public (string UMN, string GAUMN, string SessionUMN, AuthenticationResult AuthResult, DateTimeOffset ExpiresOn, string LastError) Authenticate()
        {
            // Runs the authentication on a separate thread that ends as soon as authentication is completed
            return RunIsolated(() => AuthenticateAsync().GetAwaiter().GetResult());
        }
        /// <summary>
        /// Silent counterpart of Authenticate; it uses the same isolated thread and the same
        /// exception wrapping.
        /// </summary>
        public (string UMN, string SessionUMN, string AuthResult, DateTimeOffset ExpiresOn, string LastError) SilentlyAuthenticate()
        {
            return RunIsolated(() => SilentlyAuthenticateAsync().GetAwaiter().GetResult());
        }


        /// <summary>
        /// Runs the logout on the thread pool and blocks until both authenticators have been
        /// cleared.
        /// </summary>
        public bool ClearAuthentication()
        {
            return Task.Run(() => ClearAuthenticationAsync()).GetAwaiter().GetResult();
        }

        // Runs a function on a separate thread and waits for it to finish
        private static T RunIsolated<T>(Func<T> func)
        {
            // The result and error are captured by the lambda and read only after Join, so the
            // worker thread has finished writing them. The background flag lets the process exit
            // even if the worker is still running.
            T result = default(T);
            Exception error = null;

            Thread thread = new Thread(() =>
            {
                try { result = func(); }
                catch (Exception ex) { error = ex; }
            });
            thread.IsBackground = true;

            thread.Start();
            thread.Join();

            if (error != null)
                throw new AggregateException(error);

            return result;
        }

        private async Task<(string UMN, string GAUMN, string SessionUMN, AuthenticationResult AuthResult, DateTimeOffset ExpiresOn, string LastError)> AuthenticateAsync()
        {
            // The Advantage sign-in runs first because its UMN decides whether the sessions token
            // is requested at all.
            var (umn, accessToken, authResult, expiresOn, advantageError) = await advantageAuthenticator?.AuthenticateAsync();

            string gaumn = string.Empty;
            DateTimeOffset earliestExpiration = expiresOn;
            // Errors build up as "Advantage: <advantage error> / <session error>"; when only the
            // session step fails, the text starts with " / ".
            string lastError = !string.IsNullOrEmpty(advantageError) ? "Advantage: " + advantageError : string.Empty;

            // An empty UMN means the Advantage step failed, so the session step is skipped and
            // GAUMN stays empty.
            if (!string.IsNullOrEmpty(umn))
            {
                var (sessionUmn, _, sessionExpiresOn, sessionError) = await sessionsAuthenticator?.SilentlyAuthenticateAsync();
                gaumn = sessionUmn;
                // Reports the earlier of the two expiry times. For example, Advantage expiring at
                // 10:00 and sessions at 09:30 gives 09:30, so the caller renews before either
                // token lapses.
                if (sessionExpiresOn < expiresOn)
                    earliestExpiration = sessionExpiresOn;

                if (!string.IsNullOrEmpty(sessionError))
                    lastError += " / " + sessionError;
            }

            return (umn, gaumn, accessToken, authResult, earliestExpiration, lastError);
        }
        /// <summary>
        /// Mirrors AuthenticateAsync, but both authenticators are asked silently and the Advantage
        /// error is formatted as "Advantage (&lt;error&gt;)".
        /// </summary>
        private async Task<(string UMN, string SessionUMN, string AuthResult, DateTimeOffset ExpiresOn, string LastError)> SilentlyAuthenticateAsync()
        {
            var (umn, authResult, expiresOn, advantageError) = await advantageAuthenticator?.SilentlyAuthenticateAsync();

            string mgUmn = string.Empty;
            DateTimeOffset earliestExpiration = expiresOn;
            string lastError = string.Empty;

            if (!string.IsNullOrEmpty(advantageError))
                lastError += "Advantage (" + advantageError + ")";

            // The sessions token is requested only after the Advantage step returns a UMN; its
            // expiry can only pull earliestExpiration earlier.
            if (!string.IsNullOrEmpty(umn))
            {
                var (sessionUmn, _, sessionExpiresOn, sessionError) = await sessionsAuthenticator?.SilentlyAuthenticateAsync();
                mgUmn = sessionUmn;
                if (sessionExpiresOn < expiresOn)
                    earliestExpiration = sessionExpiresOn;

                if (!string.IsNullOrEmpty(sessionError))
                    lastError += " / " + sessionError;
            }

            return (umn, mgUmn, authResult, earliestExpiration, lastError);
        }

        /// <summary>
        /// Both logouts are awaited one after the other, so the sessions logout still runs when the
        /// first one reports false. The result is true only if both succeed.
        /// </summary>
        private async Task<bool> ClearAuthenticationAsync()
        {
            bool loggedOut = await advantageAuthenticator?.ClearAuthenticationAsync();
            bool sessionLoggedOut = await sessionsAuthenticator?.ClearAuthenticationAsync();
            return loggedOut && sessionLoggedOut; // Don't clear the UMN, it should persist after logout
        }
        #endregion


        #region License Functions

        public List<LicenseData> GetLicenses()
        {
            return GetLicensesAsync().Result;
        }

        /// <summary>
        /// Unlike the other requests, this one goes to the Advantage URL. Any failure, including a
        /// bad status, bad JSON or an exception, returns null.
        /// </summary>
        private async Task<List<LicenseData>> GetLicensesAsync(int retryIdx = 0)
        {
            var token = tokenHandler?.GetToken();
            // No call is made without a base URL and a non-empty token.
            if (string.IsNullOrEmpty(advantageUrl) || string.IsNullOrEmpty(token)) return null;

            try
            {
                using (HttpClient client = new HttpClient())
                {
                    client.BaseAddress = new Uri(this.advantageUrl);
                    client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", token);

                    var response = await client.GetAsync(versionRoute + "licenses").ConfigureAwait(false);

                    if (!response.IsSuccessStatusCode)
                    {
                        // Only a 401 is retried, and only when the refresh succeeds and retryIdx
                        // is still within maxRetryCount. The retry builds a new client with the
                        // new token.
                        if (response.StatusCode == System.Net.HttpStatusCode.Unauthorized && ++retryIdx <= maxRetryCount && (tokenHandler?.RefreshToken() ?? false))
                        {
                            return await GetLicensesAsync(retryIdx: retryIdx);
                        }
                        return null;
                    }

                    string content = await response.Content.ReadAsStringAsync();
                    var licensesResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<LicensesResponse>(content);
                    if (licensesResponse != null && licensesResponse.Success && licensesResponse.Result != null)
                    {
                        // Maps each server record's ActivationKey to activationId and its
                        // SerialNumber to serialNumber.
                        return licensesResponse.Result.Select(r => new LicenseData
                        {
                            activationId = r.ActivationKey,
                            serialNumber = r.SerialNumber
                        }).ToList();
                    }
                    else
                    {
                        return null;
                    }
                }
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Both values are in seconds. The ref arguments are left untouched when the call fails or
        /// the reply lacks a result.
        /// </summary>
        public bool GetSessionTiming(ref int sessionTimeout, ref int heartbeat)
        {
            SessionTimingResponse sessionTimingResponse = Get<SessionTimingResponse>("session/timing");
            if (sessionTimingResponse != null && sessionTimingResponse.Success && sessionTimingResponse.Result != null)
            {
                sessionTimeout = sessionTimingResponse.Result.SessionTimeoutInSeconds;
                heartbeat = sessionTimingResponse.Result.HeartbeatIntervalInSeconds;
                return true;
            }
            return false;
        }

        /// <summary>
        /// Sends the stored UMN, the activation key and this process's ID. Only the status and the
        /// Error fields of the reply reach the returned Response.
        /// </summary>
        public Response SignInSession(string activationKey)
        {
            return Post<SessionSignInResponse>(contentData: new { umn = umn, activationKey = activationKey, processId = this.processId }, path: "session/login");
        }

        public Response SignOutSession(string activationKey)
        {
            return Post<BaseResponse>(contentData: new { umn = umn, activationKey = activationKey, processId = this.processId }, path: "session/logout");
        }

        /// <summary>
        /// Returns true only when a reply arrived, its Success flag held after the status check in
        /// GetAsync, and Result was true.
        /// </summary>
        public bool CheckSession(string activationKey)
        {
            var response = Get<CheckSessionResponse>("session/check", FilterByUmnAndKey(activationKey));
            return (response != null && response.Success) ? (response?.Result ?? false) : false;
        }

        /// <summary>
        /// Device sign-in and sign-out send only the stored UMN.
        /// </summary>
        public Response SignInDevice()
        {
            return Post<BaseResponse>(contentData: new { umn = umn }, path: "devices/login");
        }

        public Response SignOutDevice()
        {
            return Post<BaseResponse>(contentData: new { umn = umn }, path: "devices/logout");
        }

        /// <summary>
        /// The Response from Post is never null here, because Post returns a new Response when
        /// PostAsync throws.
        /// </summary>
        public bool DeactivateLicenseOnServer(string activationKey)
        {
            return Post<BaseResponse>(contentData: new { umn = umn, activationKey = activationKey }, path: "devices/release").success;
        }

        public bool IsLicenseActivatedOnServer(string activationKey)
        {
            var response = Get<IsLicenseActivatedResponse>("devices/license/activated", FilterByUmnAndKey(activationKey));
            return (response != null && response.Success) ? (response?.Result ?? false) : false;
        }

        /// <summary>
        /// Gets the maximum number of devices allowed per user from the server.
        /// </summary>
        /// <param name="maxNumberOfDevices">The maximum number of devices, or 0 if the value could not be retrieved.</param>
        /// <returns>True if the value was successfully retrieved, false otherwise.</returns>
        public bool GetMaxNumberOfDevices(ref int maxNumberOfDevices)
        {
            var response = Get<MaxNumberOfDevicesResponse>("devices/maxnumbers");
            maxNumberOfDevices = response?.Result ?? 0;
            // A successful reply with a result of 0 still returns false, because zero is treated
            // as "not retrieved".
            return response != null && response.Success && maxNumberOfDevices > 0;
        }

        /// <summary>
        /// Gets the number of days between device flushes from the server.
        /// </summary>
        /// <param name="deviceFlushInterval">The number of days.</param>
        /// <returns>True if the value was successfully retrieved, false otherwise.</returns>
        public bool GetFlushDevicesInterval(ref int deviceFlushInterval)
        {
            var response = Get<DevicesFlushIntervalResponse>("devices/flushinterval");
            // The interval is set to 0 when no reply arrives, but the method still returns true
            // for a successful reply even if its value is 0.
            deviceFlushInterval = response?.Result ?? 0;
            return response != null && response.Success;
        }

        /// <summary>
        /// Flushes all registered devices on the server.
        /// </summary>
        /// <param name="flushInterval">Outputs the number of days between every flush.</param>
        /// <param name="daysLeftTillNextFlush">Outputs the  number of days left until the next flush.</param>
        /// <returns>Response from the server.</returns>
        public Response FlushAllDevices(ref int flushInterval, ref int daysLeftTillNextFlush)
        {
            Response response = Post<BaseResponse>(contentData: null, path: "devices/flushall");
            // The flush timing is read only for a failed reply with error code 529 that carries
            // data. In every other case the ref arguments keep their incoming values.
            if (response != null && !response.success && response.data != null && response.errorCode == 529)
            {
                // We cannot flush right now, try to get the days from response
                try
                {
                    // The error data is serialized and parsed back into a JObject so its fields
                    // can be read by key, whatever object type it was deserialized as.
                    var content = Newtonsoft.Json.Linq.JObject.Parse(JsonUtility.Serialize(response.data));
                    Newtonsoft.Json.Linq.JToken flushIntervalToken = content["flushInterval"];
                    Newtonsoft.Json.Linq.JToken daysLeftToken = content["daysLeft"];
                    if (flushIntervalToken != null && daysLeftToken != null)
                    {
                        flushInterval = flushIntervalToken.Value<int>();
                        // For example, daysLeft 2.3 becomes 3 and exactly 2.0 stays 2.
                        daysLeftTillNextFlush = (int)Math.Ceiling(daysLeftToken.Value<double>()); // Use double for days left to allow rounding up to the next day
                    }
                }
                catch { }
            }
            return response;
        }

        /// <summary>
        /// Checks if it is possible to flush the devices on the server.
        /// </summary>
        /// <returns>True if it is possible to flush the devices, false otherwise.</returns>
        public bool CanFlushDevices()
        {
            var response = Get<CanFlushDevicesResponse>("devices/canflush");
            return (response != null && response.Success) ? (response?.Result ?? false) : false;
        }
        #endregion

        #region Get and Post
        /// <summary>
        /// Any exception from the blocked task, including an AggregateException, becomes null, so
        /// callers cannot tell a network failure from a missing reply.
        /// </summary>
        private TResponse Get<TResponse>(string path, string query = "") where TResponse : BaseResponse
        {
            try
            {
                return GetAsync<TResponse>(path: path, query: query).Result;
            }
            catch
            {
                return null;
            }
        }


        /// <summary>
        /// Calls the sessions URL with the query string appended as given, so query must start with
        /// "?" or be empty.
        /// </summary>
        private async Task<TResponse> GetAsync<TResponse>(string path, string query = "", int retryIdx = 0) where TResponse : BaseResponse
        {
            var token = tokenHandler?.GetToken() ?? null;
            // The "?? null" adds nothing: the null-conditional call already yields null when there
            // is no token handler.
            if (string.IsNullOrEmpty(sessionsUrl) || string.IsNullOrEmpty(token)) return null;

            try
            {
                using (HttpClient client = new HttpClient())
                {
                    client.BaseAddress = new Uri(this.sessionsUrl);
                    client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", token);

                    var response = await client.GetAsync(versionRoute + path + query).ConfigureAwait(false);
                    // Only the listed statuses have their body parsed. Any other status, such as
                    // 404, and a 401 after the retry is used up, fall through to return null.
                    if (response?.Content != null)
                    {
                        switch (response.StatusCode)
                        {
                            case System.Net.HttpStatusCode.OK:
                            case System.Net.HttpStatusCode.BadRequest:
                            case System.Net.HttpStatusCode.Forbidden:
                            case System.Net.HttpStatusCode.InternalServerError:
                            case System.Net.HttpStatusCode.Conflict:
                                {
                                    string content = await response.Content.ReadAsStringAsync();
                                    var cloudResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<TResponse>(content);
                                    // A body saying success on a 400, 403, 409 or 500 reply is
                                    // forced to false. If the body deserializes to null, this line
                                    // throws and the catch below returns null.
                                    cloudResponse.Success = cloudResponse.Success && response.IsSuccessStatusCode;
                                    return cloudResponse;
                                }
                            case System.Net.HttpStatusCode.Unauthorized:
                                {
                                    // Stops after one retry or when the refresh fails, leaving the
                                    // method to return null.
                                    if (++retryIdx > maxRetryCount || !(tokenHandler?.RefreshToken() ?? false))
                                        break;

                                    return await GetAsync<TResponse>(path, query, retryIdx: retryIdx).ConfigureAwait(false);
                                }
                        }
                    }
                }
            }
            catch { }

            return default;
        }

        /// <summary>
        /// Unlike Get, this never returns null: a thrown task yields a new Response instead.
        /// </summary>
        private Response Post<TResponse>(object contentData, string path) where TResponse : BaseResponse
        {
            try
            {
                return PostAsync<TResponse>(contentData, path).Result;
            }
            catch
            {
                return new Response();
            }
        }

        private async Task<Response> PostAsync<TResponse>(object contentData, string path, int retryIdx = 0) where TResponse : BaseResponse
        {
            // This default is returned unchanged when there is no URL or token, for statuses
            // outside the switch, and when a 401 cannot be retried.
            Response response = new Response { success = false, errorCode = -1 };

            var token = tokenHandler?.GetToken() ?? null;
            if (string.IsNullOrEmpty(sessionsUrl) || string.IsNullOrEmpty(token)) return response;

            try
            {
                using (HttpClient client = new HttpClient())
                {
                    client.BaseAddress = new Uri(this.sessionsUrl);
                    client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", token);

                    // A null payload is sent as an empty body, as FlushAllDevices does; otherwise
                    // the object is serialized as UTF-8 JSON.
                    StringContent content = contentData != null ? new StringContent(JsonUtility.Serialize(contentData), Encoding.UTF8, "application/json") : new StringContent("");
                    using (content)
                    {
                        var httpResponse = await client.PostAsync(versionRoute + path, content).ConfigureAwait(false);
                        if (httpResponse != null)
                        {
                            switch (httpResponse.StatusCode)
                            {
                                case System.Net.HttpStatusCode.OK:
                                case System.Net.HttpStatusCode.BadRequest:
                                case System.Net.HttpStatusCode.Forbidden:
                                case System.Net.HttpStatusCode.InternalServerError:
                                case System.Net.HttpStatusCode.Conflict:
                                    {
                                        string responseContent = await httpResponse.Content.ReadAsStringAsync();
                                        var cloudResponse = Newtonsoft.Json.JsonConvert.DeserializeObject<TResponse>(responseContent);

                                        // Success needs both a 2xx status and a parsed body. The
                                        // error code, message and data come only from the body's
                                        // Error object, so a parsed reply with no Error has
                                        // errorCode 0.
                                        response = new Response
                                        {
                                            success = httpResponse.IsSuccessStatusCode && cloudResponse != null,
                                            errorCode = cloudResponse?.Error?.Code ?? 0,
                                            errorMessage = cloudResponse?.Error?.Message ?? string.Empty,
                                            data = cloudResponse?.Error?.Data
                                        };
                                        break;
                                    }
                                case System.Net.HttpStatusCode.Unauthorized:
                                    {
                                        // With retryIdx 0, the first 401 refreshes and retries
                                        // once; a second 401 breaks out and returns the default
                                        // with errorCode -1.
                                        if (++retryIdx > maxRetryCount || !(tokenHandler?.RefreshToken() ?? false))
                                            break;

                                        return await PostAsync<TResponse>(contentData, path, retryIdx: retryIdx).ConfigureAwait(false);
                                    }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // The error code stays -1, so the caller sees a failed Response carrying the
                // exception message.
                response.errorMessage = ex.Message;
            }

            return response;
        }
        #endregion

        #region Helper Functions

        /// <summary>
        /// Both values are URL-escaped, so a UMN of "a b" is sent as "a%20b". The activation key
        /// must not be null, because EscapeDataString throws on null, and this helper runs before
        /// Get's try block.
        /// </summary>
        private string FilterByUmnAndKey(string activationKey)
        {
            return $"?umn={Uri.EscapeDataString(umn)}&activationKey={Uri.EscapeDataString(activationKey)}";
        }

        /// <summary>
        /// Checks if there is a connection to the internet.
        /// </summary>
        /// <returns>True if there is a connection, false otherwise.</returns>
        public static bool CheckInternetConnection()
        {
            return CheckConnection();
        }

        /// <summary>
        /// Checks if the application is connected to the internet by pinging Microsoft and Google servers.
        /// </summary>
        /// <returns>True if connected to the internet, false otherwise.</returns>
        private static bool CheckConnection()
        {
            // The || short-circuits, so the second host is pinged only when the first fails. With
            // the 2000 ms timeout, the worst case is about four seconds.
            return Ping("www.microsoft.com") || Ping("www.google.com");
        }

        public static bool AttemptPing(string address)
        {
            return Ping(address);
        }

        /// <summary>
        /// Returns false for an empty address, a non-success reply or a PingException; other
        /// exception types are not caught here.
        /// </summary>
        private static bool Ping(string address)
        {
            if (string.IsNullOrEmpty(address)) return false;

            try
            {
                using (Ping pinger = new Ping())
                {
                    PingReply reply = pinger.Send(address, 2000);
                    return reply?.Status == IPStatus.Success;
                }
            }
            catch (PingException)
            {
                return false;
            }
        }

        #endregion

        #region Licensing Watcher
        public static bool StartWatcher()
        {
            return StartWatcherInternal();
        }

        private static bool StartWatcherInternal()
        {
            // Returns false both when a watcher already answers on the pipe and when starting
            // fails, so callers cannot tell these cases apart by the result alone.
            if (IsWatcherRunning()) return false;

            try
            {
                string watcherPath = GetWatcherPath();
                if (string.IsNullOrEmpty(watcherPath) || !File.Exists(watcherPath)) return false;

                ProcessStartInfo startInfo = new ProcessStartInfo();
                startInfo.FileName = watcherPath;
                // The executable is launched through the shell, started from its own folder.
                startInfo.UseShellExecute = true;
                startInfo.WorkingDirectory = Path.GetDirectoryName(watcherPath);
                startInfo.CreateNoWindow = true;

                Process process = Process.Start(startInfo);
                return (process != null);
            }
            catch { }

            return false;
        }

        private static string GetWatcherPath()
        {
            const string watcherName = "WelvidexLicensingWatcher";
            string commonFilesPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles);

            if (!Environment.Is64BitProcess)
            {
                // A 32-bit process on 64-bit Windows gets the "Program Files (x86)" common folder.
                // Removing " (x86)" points at the 64-bit "Program Files\Common Files" location
                // where the watcher is looked for.
                commonFilesPath = commonFilesPath.Replace(" (x86)", string.Empty);
            }

            return Path.Combine(commonFilesPath, "Welvidex\\Licensing_Client\\" + watcherName, watcherName + ".exe");
        }

        /// <summary>
        /// Treats the watcher as running when a pipe connection and a one-line write of "Ping"
        /// succeed within the connect timeout.
        /// </summary>
        private static bool IsWatcherRunning()
        {
            return SendToWatcherPipe("Ping");
        }

        /// <summary>
        /// Starts the Welvidex Licensing Watcher, or asks a running one to restart; this will also re-initialize the pipe server.
        /// </summary>
        /// <returns>True if the watcher was re-initialized, false otherwise.</returns>
        public static bool ReinitializeWatcher()
        {
            // If a new watcher was just started, that counts as re-initialized; otherwise the
            // running one is sent "Init". If neither works, the result is false.
            if (StartWatcherInternal())
                return true;

            return SendToWatcherPipe("Init");
        }

        /// <summary>
        /// Manually forces the watcher to sync its license queue immediately.
        /// </summary>
        public static void ForceWatcherSync()
        {
            // A freshly started watcher is not sent "Sync"; the command goes only to a watcher
            // that was already running.
            if (!StartWatcherInternal())
                SendToWatcherPipe("Sync");
        }

        public void RegisterProcessId()
        {
            if (processIdRegistered) return;
            // The message has the form "NamedUserProcessId=4812", using the ID captured in the
            // constructor.
            if (SendToWatcherPipe($"NamedUserProcessId={processId}"))
            {
                processIdRegistered = true;
            }
        }

        /// <summary>
        /// Returns false (does not throw) if the watcher pipe is not available.
        /// </summary>
        private static bool SendToWatcherPipe(string message)
        {
            // Each message is one line on a new connection, and no reply is read, so success means
            // only that the connect and write finished without an exception.
            if (string.IsNullOrEmpty(message)) return false;

            bool sent = false;

            Thread thread = new Thread(() =>
            {
                try
                {
                    // The pipe name ends with the Windows session ID, so a client reaches only the
                    // watcher pipe of its own session.
                    using (var client = new NamedPipeClientStream(
                        ".",
                        "WelvidexLicensingPipe_" + Process.GetCurrentProcess().SessionId,
                        PipeDirection.InOut))
                    {
                        // Waits up to 5000 ms for the server; a timeout throws and is caught
                        // below, which makes the send return false.
                        client.Connect(5000);

                        using (var writer = new StreamWriter(client))
                        {
                            writer.AutoFlush = true;
                            writer.WriteLine(message);
                        }
                    }
                    // Reached only after the writer has been disposed and flushed the line without
                    // throwing.
                    sent = true;
                }
                catch
                {
                    sent = false;
                }
            });

            // Ensure STA mode is set (which is required for the client)
            thread.TrySetApartmentState(ApartmentState.STA);

            thread.IsBackground = true;
            thread.Start();
            // Join blocks the caller until the send finishes, which can take up to the 5000 ms
            // connect timeout when no watcher is listening.
            thread.Join();

            return sent;
        }

        #endregion
    }
}
