/*
 * Collects telemetry events from the host application, batches them on a background worker thread
 * and posts them as JSON to Google Analytics 4, to a telemetry gateway, or to both, as a routing
 * configuration fetched at construction decides per event. Callers enqueue events. A one-shot
 * timer armed when the queue goes from empty to non-empty, or reaching the batch size, triggers
 * FlushEvents, which wakes the worker through Work and an auto-reset handle. The worker enriches
 * each event with session, country, OS, trial and internal-use parameters, pairs command start and
 * end events to add execution time, and sends the batch. Gateway payloads that cannot be delivered
 * are appended to a per-user binary file of CRC32-checked records, which is trimmed above a size
 * limit and replayed after a later successful send. License consumption is posted to the gateway
 * synchronously with a timeout, and Dispose or FlushPendingEvents drains the queue before
 * shutdown.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net;
using System.Net.Http;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

using Microsoft.Win32;

using System.Globalization;
using System.Reflection;

namespace RallaFen
{
    public class GrTelemetryEventsManager : IDisposable
    {
        /// <summary>
        /// Created once per process and shared by every instance, so all events sent from this
        /// process carry the same session_id unless an event supplies its own.
        /// </summary>
        private readonly static Guid sessionId = Guid.NewGuid();
        /// <summary>
        /// Resolved once per process from the system's kernel32 version, and empty when that
        /// version is not one of those mapped in GetWindowsVersion.
        /// </summary>
        private static readonly string windowsVersion = GetWindowsVersion();
        private string measurementId = string.Empty;
        private string gaCollectUrl = string.Empty;
        private string telemetryGatewayUrl = string.Empty;
        /// <summary>
        /// Sent as Client_Id in every payload and used as the suffix of userId. It is fixed at
        /// construction.
        /// </summary>
        private readonly string umn = string.Empty;
        private readonly string userId = string.Empty;
        private string applicationName = string.Empty;
        private string applicationDisplayName = string.Empty;
        private string applicationVersion = string.Empty;
        public string ApplicationName { get { return applicationName; } }
        public string ApplicationDisplayName { get { return applicationDisplayName; } }
        public string ApplicationVersion { get { return applicationVersion; } }
        public string UMN { get { return umn; } }
        public string MeasurementId { get { return measurementId; } }

        public string TelemetryGatewayUrl { get { return telemetryGatewayUrl; } }

        public string UserId { get { return userId; } }
        /// <summary>
        /// True from the moment Work claims the worker until the worker finds the queue empty. Work
        /// flips it under isWorkingMutex, so only one caller at a time can go on to signal or start
        /// the thread.
        /// </summary>
        private bool isWorking = false;
        public bool IsWorking { get { return isWorking; } }
        /// <summary>
        /// The getter hands back the queue object itself, not a copy, and the lock covers only
        /// reading the reference. The setter swaps in a whole new queue and then calls Work so the
        /// worker drains it.
        /// </summary>
        public Queue<ITelemetryEvent> Events
        {
            get
            {
                lock (eventsMutex)
                {
                    return events;
                }
            }
            set
            {
                lock (eventsMutex)
                {
                    events = value;
                }

                // Work returns at once when disabled or when the worker is already busy; otherwise
                // it signals or starts the thread.
                Work();
            }
        }

        private Queue<ITelemetryEvent> events = new Queue<ITelemetryEvent>();
        /// <summary>
        /// Guards the queue. Where both locks are held together (FlushEvents calling Work, and
        /// FlushPendingEvents), this one is taken first and isWorkingMutex inside it.
        /// </summary>
        private object eventsMutex = new object();
        private object isWorkingMutex = new object();
        /// <summary>
        /// Auto-reset: each Set releases one WaitOne in the worker and then closes again. A Set
        /// made while the worker is running is remembered and lets the worker pass its next wait
        /// once.
        /// </summary>
        private EventWaitHandle handle = new EventWaitHandle(false, EventResetMode.AutoReset);

        /// <summary>
        /// Set by Work when it starts the worker and cleared in the worker's finally block when the
        /// loop ends through an exception. Work starts a new thread only while this is null.
        /// </summary>
        Thread thread; 
        public Thread Thread { get { return thread; } }
        /// <summary>
        /// Copied into the serial_number parameter of launch, checkout, start and end events by
        /// SetAllSerialsProperty; an empty value leaves events untouched.
        /// </summary>
        private string allSerials = string.Empty;

        private bool internalUse = false;
        private bool trial = false;
        /// <summary>
        /// Read from the registry each time DemoASRPath is set, and added as trial_id only while
        /// Trial is true.
        /// </summary>
        private string trialId = string.Empty;
        private string demoASRPath = string.Empty;
        public bool InternalUse { get { return internalUse; } set { internalUse = value; } }
        public string AllSerials { get { return allSerials; } set { allSerials = value; } }
        public bool Trial { get { return trial; } set { trial = value; } }
        /// <summary>
        /// Setting the path refreshes trialId at once, so Trial and DemoASRPath can be set in
        /// either order. A later registry change is not seen until the path is set again.
        /// </summary>
        public string DemoASRPath { get { return demoASRPath; } set { demoASRPath = value; trialId = GetTrialId(); } }

        /// <summary>
        /// Start events held back until their matching end event arrives. Only HandleCommandEvents,
        /// running on the worker thread, reads or changes this list, which is why it has no lock.
        /// </summary>
        private List<ITelemetryEvent> currentlyRunningCommands = new List<ITelemetryEvent>();

        /// <summary>
        /// Assigned only in the constructor, so a later change in connectivity is not noticed.
        /// While it is false, gateway payloads go straight to disk and GA4 events are not sent.
        /// </summary>
        private bool internetActive = true;
        /// <summary>
        /// Starts true and is not reassigned anywhere in this class; each public entry point
        /// returns early when it is false.
        /// </summary>
        private bool enabled = true;

        /// <summary>
        /// Passes applicationName as the display name as well.
        /// </summary>
        public GrTelemetryEventsManager(string measurementId, string apiSecretKeyGA4, string telemetryGatewayUrl, string apiSecretKeyTelemetry,
            string applicationName, string applicationVersion, bool internalUse, string umn)
            : this(measurementId, apiSecretKeyGA4, telemetryGatewayUrl, apiSecretKeyTelemetry,
                  applicationName, applicationName, applicationVersion, internalUse, umn) { }

        public GrTelemetryEventsManager(string measurementId, string apiSecretKeyGA4, string telemetryGatewayUrl, string apiSecretKeyTelemetry,
            string applicationName, string applicationDisplayName, string applicationVersion, bool internalUse, string umn)
        {
            
            this.applicationName = applicationName;
            this.applicationDisplayName = applicationDisplayName;
            this.applicationVersion = applicationVersion;
            this.umn = umn;
            this.internalUse = internalUse;
            // Both HTTP clients are created before the connectivity probe and the routing fetch,
            // because FetchTelemetryRoutingConfig returns the default config when the gateway
            // client is null.
            InitGA4HttpClient(measurementId, apiSecretKeyGA4);
            InitTelemetryHttpClient(telemetryGatewayUrl, apiSecretKeyTelemetry);

            string osUser = System.Environment.UserName;
            // Example: OS user "svc" and umn "U1" give "svc@U1"; a blank OS user gives just "U1".
            userId = (!string.IsNullOrWhiteSpace(osUser) ? (osUser + "@") : string.Empty) + umn;

            // Each ping waits up to two seconds, so when offline, construction can block for about
            // four seconds. This call has to come before the routing fetch, which is skipped when
            // offline.
            internetActive = CheckInternetConnectivity();

            // Initialize the batch timer
            batchTimer = new System.Threading.Timer(BatchTimerCallback, null, Timeout.Infinite, Timeout.Infinite);

            // Fetch the telemetry routing configuration
            routingConfig = FetchTelemetryRoutingConfig();
        }

        /// <summary>
        /// Initializes the HttpClient for sending telemetry data to GA4.
        /// </summary>
        /// <param name="measurementId">The measurement ID to be used in the GA4 endpoint.</param>
        /// <param name="apiSecretKey">The api secret key to be used in the GA4 endpoint.</param>
        public void InitGA4HttpClient(string measurementId, string apiSecretKey)
        {
            this.measurementId = measurementId;
            // The host config's appSettings can replace the base collect URL; the secret and
            // measurement id are then appended as query parameters. Example: secret "s" and id
            // "G-1" give ".../mp/collect?api_secret=s&measurement_id=G-1".
            gaCollectUrl = Setting("RallaFen.GA4CollectUrl", "https://www.google-analytics.com/mp/collect") + "?api_secret=" + apiSecretKey + "&measurement_id=" + measurementId;
            ga4HttpClient = new HttpClient();
            // BaseAddress is the full collect URL. SendToEndpoint posts to gaCollectUrl itself,
            // which as an absolute URI is used as it is.
            ga4HttpClient.BaseAddress = new Uri(gaCollectUrl);
        }

        /// <summary>
        /// Initializes the HttpClient for sending telemetry data to Welvidex API Gateway.
        /// </summary>
        /// <param name="telemetryGatewayUrl">The URL to be used in the HttpClient.</param>
        /// <param name="apiSecretKey">The api key to be used in the gateway API.</param>
        public void InitTelemetryHttpClient(string telemetryGatewayUrl, string apiSecretKey)
        {
            this.telemetryGatewayUrl = telemetryGatewayUrl;
            telemetryHttpClient = new HttpClient();
            // Every request through this client carries the key header: routing fetches, event
            // posts, consumption calls and persisted replays alike.
            telemetryHttpClient.DefaultRequestHeaders.Add("X-Api-Key", apiSecretKey);
            telemetryHttpClient.BaseAddress = new Uri(this.telemetryGatewayUrl);
        }

        /// <summary>
        /// Fetches the active event-routing configuration from the telemetry gateway.
        /// Called once during construction. Returns a default config on failure.
        /// </summary>
        private TelemetryRoutingConfig FetchTelemetryRoutingConfig()
        {
            try
            {
                // When offline or without a client, every event falls back to the routing of a
                // freshly constructed TelemetryRoutingConfig.
                if (telemetryHttpClient == null || !internetActive)
                    return new TelemetryRoutingConfig();

                // Example: a gateway URL ".../telemetry/world/" trims to ".../telemetry/world",
                // then to ".../telemetry", giving ".../telemetry/event-routing". At most one of
                // the two suffixes is removed.
                string baseUrl = telemetryGatewayUrl.TrimEnd('/');
                // Strip /world or /internal suffix
                if (baseUrl.EndsWith("/world"))
                    baseUrl = baseUrl.Substring(0, baseUrl.Length - "/world".Length);
                else if (baseUrl.EndsWith("/internal"))
                    baseUrl = baseUrl.Substring(0, baseUrl.Length - "/internal".Length);

                string configUrl = baseUrl + "/event-routing";
                // Blocks the constructing thread on the HTTP call through .Result, bounded only by
                // the client's timeout.
                var httpResponse = telemetryHttpClient.GetAsync(configUrl).Result;
                if (httpResponse.IsSuccessStatusCode)
                {
                    string json = httpResponse.Content.ReadAsStringAsync().Result;
                    return TelemetryRoutingConfig.ParseFromJson(json);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] Failed to fetch routing config: " + ex.Message);
            }
            // Reached on a non-success status or after an exception; both give the default
            // routing.
            return new TelemetryRoutingConfig();
        }

        /// <summary>
        /// PostEvent, SendEvent and their list forms behave the same way: each only queues with
        /// send set to false, so delivery waits for the batch size or the timer.
        /// </summary>
        public void PostEvent(ITelemetryEvent e)
        {
            if (enabled)
                EnqueueEvent(e, false);
        }

        public void PostEvents(List<ITelemetryEvent> evs)
        {
            if (enabled)
                EnqueueEvents(evs, false);
        }

        /// <summary>
        /// Same path as PostEvent: no immediate flush is requested.
        /// </summary>
        public void SendEvent(ITelemetryEvent e)
        {
            if (enabled)
                EnqueueEvent(e, false);
        }

        public void SendEvents(List<ITelemetryEvent> evs)
        {
            if (enabled)
                EnqueueEvents(evs, false);
        }

        /// <summary>
        /// A null event is ignored rather than queued.
        /// </summary>
        private void EnqueueEvent(ITelemetryEvent? e, bool send)
        {
            if (e != null)
                EnqueueEvents(new List<ITelemetryEvent>() { e }, send);
        }

        /// <summary>
        /// With send set to true this would flush at once; every caller here passes false.
        /// </summary>
        private void EnqueueEvents(List<ITelemetryEvent> evs, bool send)
        {
            // Ignore empty lists of events
            if (evs == null || evs.Count == 0)
                return;

            bool wasEmpty = false;
            int currentQueueSize = 0;

            lock (eventsMutex)
            {
                // Checked under the same lock as the enqueue, so only the caller that fills an
                // empty queue arms the timer.
                wasEmpty = events.Count == 0;
                foreach (var ev in evs)
                {
                    events.Enqueue(ev);
                }
                currentQueueSize = events.Count;
            }

            // If this is the first event, start the batch timer
            if (wasEmpty)
            {
                // A one-shot timer that fires once after batchTimeoutMs. Later enqueues into a
                // non-empty queue don't push it back, so the first event of a batch waits roughly
                // five seconds at most.
                batchTimer.Change(batchTimeoutMs, Timeout.Infinite);
            }

            // If batch size reached or send requested, flush immediately
            if (currentQueueSize >= batchSize || send)
            {
                // Example: with 19 events queued, adding 1 makes 20 and flushes now. Adding 3 to
                // 18 makes 21; the worker then sends 20 and loops for the last one.
                FlushEvents();
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread when the timer fires.
        /// </summary>
        private void BatchTimerCallback(object? state)
        {
            FlushEvents();
        }

        private void FlushEvents()
        {
            // The timer is disarmed under the queue lock, so a flush that finds events also
            // cancels the pending timeout. With an empty queue nothing happens and the timer keeps
            // its state.
            lock (eventsMutex)
            {
                if (events.Count > 0)
                {
                    batchTimer.Change(Timeout.Infinite, Timeout.Infinite);
                    // Called while holding eventsMutex. Work takes only isWorkingMutex and then
                    // signals or starts the thread, so it never waits on the worker's own use of
                    // eventsMutex.
                    Work();
                }
            }
        }

        /// <summary>
        /// Hands the queue to the worker thread. The first caller to flip isWorking starts or wakes
        /// it. Callers that find the flag already set return at once, because the running loop
        /// re-checks the queue before it stops.
        /// </summary>
        public void Work()
        {
            if (!enabled)
                return;

            // Thread is potentially waiting
            lock (isWorkingMutex)
            {
                if (isWorking)
                    return;
                isWorking = true;
            }

            // Set before the thread check, so a waiting worker is released by it. A brand-new
            // thread consumes this signal at its first WaitOne, which returns at once; the outer
            // loop then runs once more with isWorking false before it really waits.
            handle.Set();

            // Thread is working
            if (thread != null)
                return;

            thread = new Thread(() =>
            {
                try
                {
                    // Runs for as long as the process does, as a background thread, and leaves
                    // this loop only through an exception.
                    while (true)
                    {
                        // Read here without isWorkingMutex. It stays true for the whole drain,
                        // because only this thread clears it.
                        while (isWorking)
                        {

                            List<ITelemetryEvent> batch = new List<ITelemetryEvent>();

                            // Extract up to batchSize events from the queue
                            lock (eventsMutex)
                            {
                                // Takes at most batchSize events per round; the rest stay queued
                                // for the next pass of the inner loop.
                                int eventsToExtract = Math.Min(events.Count, batchSize);
                                for (int i = 0; i < eventsToExtract; i++)
                                {
                                    if (events.Count > 0)
                                    {
                                        batch.Add(events.Dequeue());
                                    }
                                }

                            }
                            // An empty first round ends the drain without sending, for example
                            // when the timer fires after another flush has already emptied the
                            // queue.
                            if (batch.Count == 0)
                                break;

                            // Mutate the events to handle command logic and update serial number if applicable
                            List<ITelemetryEvent> eventsToSend = new List<ITelemetryEvent>();
                            foreach (var e in batch)
                            {
                                var sendEvent = true;

                                // Launch-app events skip start/end pairing but still get serial
                                // numbers below.
                                if (e == null || !e.IsLaunchAppEvent())
                                    HandleCommandEvents(e, ref sendEvent);

                                // Applied to every event in the batch, including start events that
                                // are being held back.
                                SetAllSerialsProperty(e);

                                if (sendEvent)
                                    eventsToSend.Add(e);
                            }

                            if (eventsToSend.Count > 0)
                            {
                                // Blocks the worker on the async send with .Result, so batches go
                                // out one at a time and in queue order.
                                Task<HttpResponseMessage> send = SendBatch(eventsToSend);
                                if (send.Result.IsSuccessStatusCode)
                                {
                                    // A successful batch triggers a replay of anything persisted
                                    // earlier. SendTelemetryData may already have tried after its
                                    // gateway post, and TrySendPersistedEvents stops after its
                                    // first completed pass.
                                    TrySendPersistedEvents();
                                }
                                else
                                {
                                    // A failed batch is not re-queued. Any gateway part of it has
                                    // already been persisted by SendTelemetryData; a GA4-only
                                    // batch is not kept.
                                    Trace.WriteLine(Environment.NewLine + "Could not send telemetry events.");
                                }
                            }

                            // Checked under the lock, so the decision to stop matches the queue at
                            // that moment. Anything queued later finds the queue empty and arms
                            // the timer again, which brings the worker back.
                            lock (eventsMutex)
                            {
                                if (events.Count == 0)
                                    break;
                            }
                        }

                        lock (isWorkingMutex)
                        {
                            isWorking = false;
                        }

                        // Waits until the next Work call sets the handle.
                        handle.WaitOne();
                    }
                }
                catch (Exception ex)
                {
                    Trace.WriteLine(Environment.NewLine + $"Exception thrown: {ex.Message}");
                }
                finally
                {
                    // Clearing thread and isWorking after an exception lets the next Work call
                    // start a fresh worker.
                    thread = null!;
                    isWorking = false;
                }
            });

            // STA apartment. The thread is marked as background so it does not keep the process
            // alive, which is why FlushPendingEvents waits explicitly.
            thread.SetApartmentState(ApartmentState.STA);
            thread.IsBackground = true;
            thread.Start();
        }

        public void Dispose()
        {
            // Draining comes first so the worker can still use the clients and the timer before
            // they are disposed below.
            FlushPendingEvents();

            ga4HttpClient?.Dispose();
            telemetryHttpClient?.Dispose();
            batchTimer?.Dispose();
        }

        /// <summary>
        /// Flushes all pending events to the network, synchronously.
        /// Blocks until the worker thread has sent everything it was handed, or the timeout elapses.
        /// Unlike Dispose(), this does NOT tear down the HttpClient or timer, so the manager remains
        /// usable for subsequent events afterwards (e.g. to be disposed later again).
        /// Safe to call when there is nothing pending.
        /// </summary>
        public void FlushPendingEvents()
        {
            if (!enabled)
                return;

            lock (eventsMutex)
            {
                // With an empty queue this returns without waiting, even if the worker is still
                // sending a batch it has already dequeued.
                if (events.Count == 0)
                    return;

                // Stop the batch timer so it doesn't trigger a redundant flush while we wait.
                batchTimer?.Change(Timeout.Infinite, Timeout.Infinite);
            }

            // Kick the worker thread (starts it if not already running).
            Work();

            // Wait for the worker thread to finish draining the queue. The thread itself is
            // marked as a background thread, but if this queue is the last one being flushed
            // at process exit, we still want to block here so the events actually go out.
            var t = thread;
            if (t == null || !t.IsAlive)
                return;

            // At most 100 checks 100 ms apart. The loop leaves at the first check after the worker
            // finishes, for example about 2.4 s in for a worker that is done after 2.35 s.
            const int maxWaitMs = 10000;
            const int pollIntervalMs = 100;
            int waited = 0;
            while (waited < maxWaitMs)
            {
                lock (eventsMutex)
                {
                    // Both conditions are needed: the queue empties as soon as the worker dequeues
                    // its last batch, but that batch may still be in flight until isWorking drops.
                    if (events.Count == 0)
                    {
                        // Also require the worker to not be actively processing a batch.
                        lock (isWorkingMutex)
                        {
                            if (!isWorking)
                                break;
                        }
                    }
                }

                Thread.Sleep(pollIntervalMs);
                waited += pollIntervalMs;
            }
        }

        /// <summary>
        /// Builds the wire form of one event: formatted parameters, enrichment parameters the event
        /// lacks, and a truncated name.
        /// </summary>
        private GrTelemetryEvent? ConvertSingleEvent(ITelemetryEvent telemetryEvent)
        {
            Dictionary<string, string> parameters = new Dictionary<string, string>();

            foreach (var kvp in telemetryEvent.GetParameters())
            {
                // Keys are only truncated to 40 characters; they are not re-cased.
                string formattedKey = FormatTelemetryText(kvp.Key, MaxParameterKeyLength, false);
                // Only the values of cmd_name, measure_time_name and param1 to param3 are turned
                // from CamelCase into snake_case, and for cmd_name a trailing "_command" is then
                // removed. Example: "OpenFileCommand" becomes "open_file_command", then
                // "open_file".
                string formattedValue = FormatTelemetryText(kvp.Value, MaxParameterValueLength, ShouldParameterValueBeFormatted(formattedKey), string.Equals("cmd_name", formattedKey) ? "_command" : null);
                // When two keys become equal after truncation, the first value is kept and later
                // ones are dropped.
                if (!parameters.ContainsKey(formattedKey))
                    parameters.Add(formattedKey, formattedValue);
            }

            // Each enrichment key is added only when absent, so a value supplied by the caller
            // wins.
            if (!parameters.ContainsKey("session_id"))
                parameters.Add("session_id", sessionId.ToString());
            if (!parameters.ContainsKey("country"))
            {
                // Prefers the ISO3 geo code from CountrySeeker and falls back to the English
                // region name when that gives null, so the value can be either a code or a full
                // name.
                string countryCode = CountrySeeker.GetCountry(CountrySeeker.SYSGEOTYPE.GEO_ISO3) ?? RegionInfo.CurrentRegion.EnglishName;
                parameters.Add("country", countryCode);
            }
            // The OS is attached only to launch-app events, and only when GetWindowsVersion
            // recognised the system.
            if (telemetryEvent.IsLaunchAppEvent() && !parameters.ContainsKey("operating_system") && !string.IsNullOrEmpty(windowsVersion))
                parameters.Add("operating_system", windowsVersion);
            if (trial && !parameters.ContainsKey("trial_id") && !string.IsNullOrEmpty(trialId))
                parameters.Add("trial_id", trialId);
            // Added only when internalUse is true, as bool.ToString(), which gives "True".
            if (internalUse && !parameters.ContainsKey("internal_use"))
                parameters.Add("internal_use", internalUse.ToString());

            string nameVal = telemetryEvent.GetName();
            // Event names are cut to 40 characters; a 45-character name loses its last 5.
            if (nameVal.Length > MaxEventNameLength)
            {
                nameVal = nameVal.Substring(0, MaxEventNameLength);
            }

            return new GrTelemetryEvent()
            {
                Name = nameVal,
                Params = parameters
            };
        }

        /// <summary>
        /// Single-event form used by Send. It applies the same enrichment as a batch and is wrapped
        /// with umn as Client_Id and userId as User_Id.
        /// </summary>
        private GrTelemetryEvents? ConvertToGrTelemetryEvents(ITelemetryEvent telemetryEvent)
        {
            GrTelemetryEvent? telemetryEventData = ConvertSingleEvent(telemetryEvent);
            if (telemetryEventData == null)
                return null;

            return new GrTelemetryEvents()
            {
                Client_Id = umn,
                User_Id = userId,
                Events = new[] { telemetryEventData }
            };
        }

        /// <summary>
        /// A null or empty list gives null, which SendTelemetryData turns into a 400 response.
        /// </summary>
        private GrTelemetryEvents? ConvertBatchToGrTelemetryEvents(List<ITelemetryEvent> telemetryEvents)
        {
            if (telemetryEvents == null || telemetryEvents.Count == 0)
                return null;

            List<GrTelemetryEvent> events = new List<GrTelemetryEvent>();

            foreach (var telemetryEvent in telemetryEvents)
            {
                GrTelemetryEvent? telemetryEventData = ConvertSingleEvent(telemetryEvent);
                if (telemetryEventData != null)
                    events.Add(telemetryEventData);
            }

            if (events.Count == 0)
                return null;

            return new GrTelemetryEvents()
            {
                Client_Id = umn,
                User_Id = userId,
                Events = events.ToArray()
            };
        }

        /// <summary>
        /// Sends a serialized payload to either the GA4 or Telemetry Gateway API endpoint.
        /// </summary>
        private async Task<HttpResponseMessage> SendToEndpoint(string serializedData, string url, HttpClient httpClient, string endpointName)
        {
            // Stays null when PostAsync throws, and that null is returned; the callers here test
            // for null before reading the status.
            HttpResponseMessage? response = null;
            try
            {
                // The JSON string is sent as UTF-8 with an application/json content type.
                var content = new StringContent(serializedData, Encoding.UTF8, "application/json");
                response = await httpClient.PostAsync(url, content).ConfigureAwait(false);
            }
            catch (Exception ex)
            {
                Trace.WriteLine($"[Telemetry] {endpointName} Exception: {ex.Message}");
            }
            return response!;
        }

        /// <summary>
        /// Splits a payload by routing, posts the GA4 part and the gateway part, and decides what
        /// to persist. It returns the gateway response when there are gateway events, and otherwise
        /// the GA4 one.
        /// </summary>
        private async Task<HttpResponseMessage> SendTelemetryData(GrTelemetryEvents telemetryData)
        {
            if (telemetryData == null)
                return new HttpResponseMessage(HttpStatusCode.BadRequest);

            if (!enabled)
                return await Task.FromResult(new HttpResponseMessage(HttpStatusCode.RequestTimeout));

            // Declared outside the try so the catch block can still persist the gateway payload if
            // anything after its serialization throws.
            string? gatewaySerializedData = null;

            try
            {
                // Split events based on routing config
                var ga4Events = new List<GrTelemetryEvent>();
                var gatewayEvents = new List<GrTelemetryEvent>();

                if (telemetryData.Events != null)
                {
                    foreach (var evt in telemetryData.Events)
                    {
                        // An event can go to both endpoints, to one, or to neither; an event
                        // routed nowhere is left out of both payloads.
                        var routing = routingConfig != null
                            ? routingConfig.GetRoutingForEvent(evt.Name)
                            : TelemetryRoutingConfig.DefaultConfig;

                        if (routing.SaveToGA4)
                            ga4Events.Add(evt);
                        if (routing.SaveToWelvidexTelemetry)
                            gatewayEvents.Add(evt);
                    }
                }

                // Build gateway payload
                if (gatewayEvents.Count > 0)
                {
                    var gatewayData = new GrTelemetryEvents()
                    {
                        Client_Id = telemetryData.Client_Id,
                        User_Id = telemetryData.User_Id,
                        Events = gatewayEvents.ToArray()
                    };
                    // Serialized before the GA4 loop below adds duplicated_telemetry to the Params
                    // dictionaries the two lists share, so the gateway JSON does not carry that
                    // flag.
                    gatewaySerializedData = SerializeJSON(gatewayData);
                }

                // When offline (as found at construction), the gateway JSON is written to disk for
                // later replay and GA4 events are not sent. The 408 result makes the worker log a
                // failure.
                if (!internetActive)
                {
                    if (!string.IsNullOrEmpty(gatewaySerializedData))
                        PersistFailedEvents(gatewaySerializedData);
                    return await Task.FromResult(new HttpResponseMessage(HttpStatusCode.RequestTimeout));
                }

                // Without a gateway payload, this GA4 result is what gets returned. With no GA4
                // events either, 200 is returned; a GA4 send that threw yields 500.
                HttpResponseMessage? ga4Result = null;

                // Send GA4 events with duplicated_telemetry param
                if (ga4Events.Count > 0)
                {
                    var ga4Data = new GrTelemetryEvents()
                    {
                        Client_Id = telemetryData.Client_Id,
                        User_Id = telemetryData.User_Id,
                        Events = ga4Events.ToArray()
                    };
                    // Params here are the same dictionaries held by the routed events, so this
                    // writes into the originals.
                    foreach (var evt in ga4Data.Events!)
                    {
                        if (evt.Params != null)
                            evt.Params["duplicated_telemetry"] = "true";
                    }
                    ga4Data = ga4Data.Clone();
                    string ga4SerializedData = SerializeJSON(ga4Data);
                    ga4Result = await SendToEndpoint(ga4SerializedData, gaCollectUrl, ga4HttpClient, "Google Analytics");
                }

                // Send gateway events
                if (!string.IsNullOrEmpty(gatewaySerializedData))
                {
                    // Sent after GA4, and its result does not depend on the GA4 one.
                    var gatewayResult = await SendToEndpoint(gatewaySerializedData, telemetryGatewayUrl, telemetryHttpClient, "Telemetry Gateway");

                    // Persist if the gateway endpoint failed
                    if (gatewayResult == null || !gatewayResult.IsSuccessStatusCode)
                    {
                        // A missing or failed gateway response appends this JSON to the
                        // persistence file; the GA4 part is not persisted.
                        PersistFailedEvents(gatewaySerializedData);
                    }
                    else
                    {
                        TrySendPersistedEvents();
                    }

                    return gatewayResult ?? new HttpResponseMessage(HttpStatusCode.InternalServerError);
                }

                // Return GA4 result
                return ga4Result ?? new HttpResponseMessage(ga4Events.Count > 0 ? HttpStatusCode.InternalServerError : HttpStatusCode.OK);
            }
            catch (Exception e)
            {
                // Any exception during routing, serialization or sending persists whatever gateway
                // JSON was built, and reports 400.
                Trace.WriteLine("[Telemetry] Exception: " + e.Message);
                if (!string.IsNullOrEmpty(gatewaySerializedData))
                    PersistFailedEvents(gatewaySerializedData);
                return new HttpResponseMessage(HttpStatusCode.BadRequest);
            }
        }

        /// <summary>
        /// Public entry that bypasses the queue: it converts and sends at once on the caller's
        /// task, with no command pairing and no serial numbers applied.
        /// </summary>
        public async Task<HttpResponseMessage> SendBatch(List<ITelemetryEvent> telemetryEvents)
        {
            GrTelemetryEvents? grTelemetryEvents = ConvertBatchToGrTelemetryEvents(telemetryEvents);
            return await SendTelemetryData(grTelemetryEvents!);
        }

        /// <summary>
        /// Single-event counterpart of SendBatch, with the same direct path.
        /// </summary>
        public async Task<HttpResponseMessage> Send(ITelemetryEvent telemetryEvent)
        {
            GrTelemetryEvents? grTelemetryEvents = ConvertToGrTelemetryEvents(telemetryEvent);
            return await SendTelemetryData(grTelemetryEvents!);
        }

        /// <summary>
        /// Sets the Engagement Time for end events (so engagement time of the logs doesn't include time spent executing the specific command)
        /// and sets the execution_time parameter for end events and start events.
        /// Also determines whether an event should be sent or not.
        /// </summary>
        private void HandleCommandEvents(ITelemetryEvent? telemetryEvent, ref bool sendEvent)
        {
            if (telemetryEvent == null)
                return;

            // An end event is paired with the first held start event that has the same text and
            // the same thread id. The end event gets the execution time in milliseconds, and its
            // engagement time is moved back to the start time. Example: start at 10.000 s and end
            // at 12.500 s give execution_time "2500".
            if (telemetryEvent.IsEndEvent(out string endEventText) && !string.IsNullOrEmpty(endEventText))
            {
                var threadId = telemetryEvent.GetThreadId();
                // If the end event has no engagement time, no pairing is tried and the held start
                // event stays in the list.
                if (telemetryEvent.GetEngagementTime(out DateTime endEventTime))
                {
                    foreach (var runningCommand in currentlyRunningCommands)
                    {
                        string startEventText = null!;
                        if (runningCommand.IsOngoingEvent(out startEventText) && string.Equals(startEventText, endEventText) && threadId == runningCommand.GetThreadId())
                        {
                            if (runningCommand.GetEngagementTime(out DateTime startEventTime))
                            {
                                telemetryEvent.SetParameter("execution_time", (endEventTime - startEventTime).TotalMilliseconds.ToString(CultureInfo.InvariantCulture));
                                telemetryEvent.SetEngagementTime(startEventTime);
                            }

                            // The break right after Remove keeps the foreach from advancing its
                            // enumerator over the changed list.
                            currentlyRunningCommands.Remove(runningCommand);
                            break;
                        }
                    }
                }
            }
            else if (telemetryEvent.IsOngoingEvent(out _))
            {
                // The start event is kept but not sent; if no end event ever matches it, it stays
                // in the list and is never sent.
                currentlyRunningCommands.Add(telemetryEvent);
                sendEvent = false; // send in the end event to include execution_time in it
            }
        }

        private void SetAllSerialsProperty(ITelemetryEvent? telemetryEvent)
        {
            if (!string.IsNullOrEmpty(allSerials) && telemetryEvent != null && (telemetryEvent.IsLaunchAppEvent() || telemetryEvent.IsCheckoutFeatureEvent() || telemetryEvent.IsOngoingEvent(out _) || telemetryEvent.IsEndEvent(out _)))
            {
                telemetryEvent.SetParameter("serial_number", allSerials);
            }
        }

        /// <summary>
        /// Tracks consumption for a specified serial number.
        /// </summary>
        /// <returns>Returns a dictionary containing consumed and remaining amount for each feature, or an empty dictionary on failure.</returns>
        public Dictionary<string, ConsumptionAmount> TrackConsumption(string serialNumber, bool isInternal, string applicationName, Dictionary<string, double> consumption, out int statusCode)
        {
            // Also serves as the empty fallback returned on every early exit.
            var result = new Dictionary<string, ConsumptionAmount>();

            // A disabled manager or a null or empty consumption map reports 400 with an empty
            // result.
            if (!enabled || consumption == null || consumption.Count == 0)
            {
                statusCode = (int)HttpStatusCode.BadRequest;
                return result;
            }

            if (string.IsNullOrEmpty(serialNumber))
            {
                statusCode = (int)HttpStatusCode.BadRequest;
                return result;
            }

            // When offline as found at construction, or without a gateway, this reports 404
            // without any network call.
            if (telemetryHttpClient == null || string.IsNullOrEmpty(telemetryGatewayUrl) || !internetActive)
            {
                statusCode = (int)HttpStatusCode.NotFound;
                return result;
            }

            // A new GUID identifies each call's operation. The consumption map is copied, so later
            // changes by the caller don't reach the request.
            var request = new ConsumptionRequest
            {
                Umn = umn,
                SerialNumber = serialNumber,
                LicenseType = isInternal ? "internal" : "world",
                ApplicationName = applicationName ?? string.Empty,
                OperationGuid = Guid.NewGuid().ToString("D"),
                Consumption = new Dictionary<string, double>(consumption)
            };

            try
            {
                // Runs the blocking request on the thread pool so that the wait below can time
                // out.
                var responseTask = Task.Run(() => SendConsumptionRequest(request));
                // After 5000 ms without an answer the method returns 404 and an empty result. The
                // request itself is not cancelled and may still complete on the pool thread.
                if (responseTask.Wait(consumptionTimeoutMs))
                {
                    statusCode = responseTask.Result.StatusCode;
                    // The status code is whatever the gateway answered, failures included; a null
                    // parsed body falls back to the empty result.
                    return responseTask.Result.Data ?? result;
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] Consumption request failed: " + ex.Message);
            }

            // Reached on timeout or when the wait throws.
            statusCode = (int)HttpStatusCode.NotFound;
            return result;
        }

        /// <summary>
        /// Carries the status and parsed data from the pool thread back to TrackConsumption.
        /// </summary>
        private sealed class ConsumptionResult
        {
            public int StatusCode;
            public Dictionary<string, ConsumptionAmount> Data;
        }

        private ConsumptionResult SendConsumptionRequest(ConsumptionRequest request)
        {
            var fallbackResult = new ConsumptionResult
            {
                StatusCode = (int)HttpStatusCode.NotFound,
                Data = new Dictionary<string, ConsumptionAmount>()
            };

            if (request == null || telemetryHttpClient == null || string.IsNullOrEmpty(telemetryGatewayUrl))
                return fallbackResult;

            // Same suffix stripping as the routing fetch: a URL ending in ".../v1/internal" gives
            // ".../v1/consumptions".
            string baseUrl = telemetryGatewayUrl.TrimEnd('/');
            // Strip /world or /internal suffix
            if (baseUrl.EndsWith("/world"))
                baseUrl = baseUrl.Substring(0, baseUrl.Length - "/world".Length);
            else if (baseUrl.EndsWith("/internal"))
                baseUrl = baseUrl.Substring(0, baseUrl.Length - "/internal".Length);

            string url = baseUrl + "/consumptions";

            try
            {
                string json = request.ToJson();
                var content = new StringContent(json, Encoding.UTF8, "application/json");
                var response = telemetryHttpClient.PostAsync(url, content).Result;
                // Falls back to 500 when there is no response object.
                int statusCode = (int)(response?.StatusCode ?? HttpStatusCode.InternalServerError);

                // A non-success reply keeps the gateway's status code, with empty data.
                if (response == null || !response.IsSuccessStatusCode)
                {
                    return new ConsumptionResult
                    {
                        StatusCode = statusCode,
                        Data = new Dictionary<string, ConsumptionAmount>()
                    };
                }

                string responseJson = response.Content.ReadAsStringAsync().Result;
                return new ConsumptionResult
                {
                    StatusCode = statusCode,
                    Data = ConsumptionResponseParser.Parse(responseJson)
                };
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] consumptions call failed: " + ex.Message);
                // Exceptions such as a network failure return the 404 fallback.
                return fallbackResult;
            }
        }

        /// <summary>
        /// Persists a failed telemetry batch to disk as a single batched file (binary format with CRC32 integrity checks).
        /// The file will be retried after the next successful send or trimmed if it exceeds <see cref="maxPersistenceFileSizeBytes"/>.
        /// </summary>
        private void PersistFailedEvents(string serializedJson)
        {
            // Any I/O error is logged and this batch is not kept.
            try
            {
                if (!System.IO.Directory.Exists(telemetryPersistenceDirectory))
                    System.IO.Directory.CreateDirectory(telemetryPersistenceDirectory);

                // Trims an oversized file before appending, so the file does not keep growing past
                // the limit; the append goes ahead even when trimming happened.
                CleanupPersistedFileIfNeeded();

                // Checked before opening, because OpenOrCreate creates the file and the header
                // decision needs to know whether it existed.
                bool isNewFile = !System.IO.File.Exists(telemetryPersistencePath);

                using (var fs = new System.IO.FileStream(telemetryPersistencePath, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Write, System.IO.FileShare.None))
                {
                    // OpenOrCreate doesn't truncate, so append at the end
                    fs.Seek(0, System.IO.SeekOrigin.End);

                    // Also writes a header into an existing zero-length file, such as one left by
                    // an interrupted write.
                    if (isNewFile || fs.Length == 0)
                        WritePersistenceHeader(fs);

                    var bytes = Encoding.UTF8.GetBytes(serializedJson);
                    // Each payload becomes one record: 300 bytes of UTF-8 JSON take 308 bytes on
                    // disk, counting the 4-byte length and the 4-byte CRC.
                    WriteRecord(fs, bytes);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] Failed to persist events to disk: " + ex.Message);
            }
        }

        /// <summary>
        /// Once a replay pass completes, later calls return at once for the life of this instance.
        /// Early returns before a pass completes leave the flag false, so a later call tries again.
        /// </summary>
        private bool persistedEventsSendAttempted = false;

        /// <summary>
        /// Attempts to send events previously persisted to disk when the application was offline.
        /// The file must pass CRC32 integrity verification before any events are sent.
        /// Corrupted files are deleted without sending any of their potentially malformed contents.
        /// The file is deleted only when all events in it have been sent successfully.
        /// </summary>
        private void TrySendPersistedEvents()
        {
            if (persistedEventsSendAttempted)
                return;

            try
            {
                if (!System.IO.File.Exists(telemetryPersistencePath))
                    return;

                if (telemetryHttpClient == null || string.IsNullOrEmpty(telemetryGatewayUrl))
                    return;

                // An oversized file is only trimmed or deleted here; sending it waits for the next
                // call.
                if (CleanupPersistedFileIfNeeded())
                    return;

                // Null means the file was corrupt and ReadAllRecords has already deleted it.
                var records = ReadAllRecords();
                if (records == null)
                    return;

                if (records.Count == 0)
                {
                    DeletePersistedFile();
                    return;
                }

                var remainingRecords = new List<byte[]>();
                bool sendFailed = false;

                // Records are sent oldest first. After the first failure the remaining records are
                // kept unsent, so their order is preserved.
                foreach (var record in records)
                {
                    if (sendFailed)
                    {
                        remainingRecords.Add(record);
                        continue;
                    }

                    var json = Encoding.UTF8.GetString(record);
                    // Blocks on each post in turn, on whichever thread called
                    // TrySendPersistedEvents.
                    var resp = SendToEndpoint(json, telemetryGatewayUrl, telemetryHttpClient, "Telemetry Gateway (persisted)").Result;
                    if (resp == null || !resp.IsSuccessStatusCode)
                    {
                        sendFailed = true;
                        remainingRecords.Add(record);
                    }
                }

                if (remainingRecords.Count == 0)
                {
                    DeletePersistedFile();
                }
                else
                {
                    // Rewrites the file with only the unsent records; if records 1 and 2 of 5
                    // succeed, records 3 to 5 remain.
                    WriteAllRecords(remainingRecords);
                }

                // Set even when some records remain, so this instance does not retry them again.
                persistedEventsSendAttempted = true;
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] Failed to send persisted events: " + ex.Message);
            }
        }

        /// <summary>
        /// Checks if the persistence file exceeds the maximum allowed size and trims it if so.
        /// </summary>
        private bool CleanupPersistedFileIfNeeded()
        {
            // Returns true whenever it trimmed or removed the file, which tells
            // TrySendPersistedEvents to skip sending on this call.
            try
            {
                if (!System.IO.File.Exists(telemetryPersistencePath))
                    return false;

                var fileInfo = new System.IO.FileInfo(telemetryPersistencePath);
                // Files up to 2 MiB are left alone.
                if (fileInfo.Length <= maxPersistenceFileSizeBytes)
                    return false;

                var records = ReadAllRecords();
                // A corrupt file has already been deleted by ReadAllRecords, which counts as
                // handled.
                if (records == null)
                    return true;

                // Keeps the newest records that fit, together with the header, in 1 MiB, walking
                // from the end. Example: six 400,000-byte records make 2,400,053 bytes. The last
                // record brings the running size to 400,013 and the last two to 800,021; a third
                // would pass 1,048,576, so only the last two are kept.
                long runningSize = PersistenceHeaderSize;
                int keepFromIndex = records.Count;

                for (int i = records.Count - 1; i >= 0; i--)
                {
                    long recordSize = RecordOverheadSize + records[i].Length;
                    if (runningSize + recordSize > cleanupTargetSizeBytes)
                        break;
                    runningSize += recordSize;
                    keepFromIndex = i;
                }

                // When even the newest record alone exceeds the target, nothing is kept.
                if (keepFromIndex >= records.Count)
                {
                    DeletePersistedFile();
                }
                else
                {
                    var keptRecords = records.GetRange(keepFromIndex, records.Count - keepFromIndex);
                    WriteAllRecords(keptRecords);
                }

                Trace.WriteLine("[Telemetry] Trimmed oversized persistence file.");
                return true;
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] Failed to clean up persistence file: " + ex.Message);
            }
            return false;
        }

        /// <summary>
        /// Four magic bytes followed by one version byte, matching PersistenceHeaderSize.
        /// </summary>
        private static void WritePersistenceHeader(System.IO.FileStream fs)
        {
            fs.Write(PersistenceMagic, 0, PersistenceMagic.Length);
            fs.WriteByte(PersistenceVersion);
        }

        /// <summary>
        /// Record layout: a 4-byte length from BitConverter, the payload, then the 4-byte CRC32 of
        /// the payload.
        /// </summary>
        private static void WriteRecord(System.IO.FileStream fs, byte[] data)
        {
            // Length prefix
            var lengthBytes = BitConverter.GetBytes(data.Length);
            fs.Write(lengthBytes, 0, 4);

            // Data
            fs.Write(data, 0, data.Length);

            // CRC32 checksum
            uint crc = ComputeCrc32(data);
            var crcBytes = BitConverter.GetBytes(crc);
            fs.Write(crcBytes, 0, 4);
        }

        /// <summary>
        /// Reads all records from the persistence file, verifying magic, version, and CRC32 for each.
        /// Returns null and deletes the file if any corruption is detected.
        /// </summary>
        private List<byte[]>? ReadAllRecords()
        {
            try
            {
                // FileShare.Read lets other readers open the file while this one reads it.
                using (var fs = new System.IO.FileStream(telemetryPersistencePath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read))
                using (var reader = new System.IO.BinaryReader(fs))
                {
                    // Verify header
                    if (fs.Length < PersistenceHeaderSize)
                    {
                        // A file shorter than the 5-byte header cannot hold a valid header and is
                        // removed.
                        DeletePersistedFile();
                        return null;
                    }

                    var magic = reader.ReadBytes(PersistenceMagic.Length);
                    for (int i = 0; i < PersistenceMagic.Length; i++)
                    {
                        if (magic[i] != PersistenceMagic[i])
                        {
                            Trace.WriteLine("[Telemetry] Corrupted persistence file (bad magic). Deleting.");
                            // The stream is closed before deleting so that the open handle does
                            // not block File.Delete.
                            fs.Close();
                            DeletePersistedFile();
                            return null;
                        }
                    }

                    byte version = reader.ReadByte();
                    if (version != PersistenceVersion)
                    {
                        Trace.WriteLine("[Telemetry] Unsupported persistence file version. Deleting.");
                        fs.Close();
                        DeletePersistedFile();
                        return null;
                    }

                    // Read records with CRC validation
                    var recordList = new List<byte[]>();

                    // A single bad record discards the whole file, including any valid records
                    // before it.
                    while (fs.Position < fs.Length)
                    {
                        long remaining = fs.Length - fs.Position;
                        if (remaining < RecordOverheadSize) // 4 bytes for length + 4 bytes for CRC minimum
                        {
                            Trace.WriteLine("[Telemetry] Corrupted persistence file (truncated record header). Deleting.");
                            fs.Close();
                            DeletePersistedFile();
                            return null;
                        }

                        int recordLength = reader.ReadInt32();
                        // The length must be positive and leave room for the 4-byte CRC after the
                        // data. Example: with 20 bytes left after the length field, any length
                        // above 16 is rejected.
                        if (recordLength <= 0 || recordLength > (fs.Length - fs.Position - 4))
                        {
                            Trace.WriteLine("[Telemetry] Corrupted persistence file (invalid record length). Deleting.");
                            fs.Close();
                            DeletePersistedFile();
                            return null;
                        }

                        byte[] data = reader.ReadBytes(recordLength);
                        uint storedCrc = reader.ReadUInt32();
                        uint computedCrc = ComputeCrc32(data);

                        if (storedCrc != computedCrc)
                        {
                            Trace.WriteLine("[Telemetry] Corrupted persistence file (CRC mismatch). Deleting.");
                            fs.Close();
                            DeletePersistedFile();
                            return null;
                        }

                        recordList.Add(data);
                    }

                    return recordList;
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] Failed to read persistence file: " + ex.Message);
                // By the time this catch runs, the using blocks have disposed the stream, so this
                // reader does not block the delete.
                DeletePersistedFile();
                return null;
            }
        }

        /// <summary>
        /// Writes all given records to the persistence file with proper header and CRC32 checksums.
        /// </summary>
        private void WriteAllRecords(List<byte[]> records)
        {
            // FileMode.Create truncates, so the file is replaced as a whole rather than edited in
            // place.
            using (var fs = new System.IO.FileStream(telemetryPersistencePath, System.IO.FileMode.Create, System.IO.FileAccess.Write, System.IO.FileShare.None))
            {
                WritePersistenceHeader(fs);
                foreach (var record in records)
                    WriteRecord(fs, record);
            }
        }

        /// <summary>
        /// A missing file and a failed delete are both tolerated; a failure is only logged.
        /// </summary>
        private void DeletePersistedFile()
        {
            try
            {
                if (System.IO.File.Exists(telemetryPersistencePath))
                    System.IO.File.Delete(telemetryPersistencePath);
            }
            catch (Exception ex)
            {
                Trace.WriteLine("[Telemetry] Failed to delete persistence file: " + ex.Message);
            }
        }

        /// <summary>
        /// Computes an IEEE 802.3 CRC32 checksum using the reflected polynomial 0xEDB88320.
        /// </summary>
        private static uint ComputeCrc32(byte[] data)
        {
            // Reflected CRC-32: start from all ones, fold each byte into the low bits, and invert
            // the result at the end.
            uint crc = 0xFFFFFFFF;
            foreach (byte b in data)
            {
                crc ^= b;
                // When the low bit is 1, (crc & 1) - 1 is 0 and its complement is all ones, so the
                // polynomial is XORed in. When the low bit is 0, the subtraction wraps to all ones
                // and its complement is 0, so only the shift happens.
                for (int j = 0; j < 8; j++)
                    crc = (crc >> 1) ^ (0xEDB88320 & (~((crc & 1) - 1)));
            }
            return ~crc;
        }

        /// <summary>
        /// ConvertSingleEvent cuts event names and parameter keys to 40 characters and parameter
        /// values to 100.
        /// </summary>
        public const int MaxEventNameLength = 40;
        public const int MaxParameterKeyLength = 40;
        public const int MaxParameterValueLength = 100;

        /// <summary>
        /// Wait limit for the consumption request in TrackConsumption.
        /// </summary>
        private const int consumptionTimeoutMs = 5000;

        private System.Net.Http.HttpClient? ga4HttpClient;
        private System.Net.Http.HttpClient? telemetryHttpClient;

        /// <summary>
        /// Both the flush threshold in EnqueueEvents and the largest batch the worker takes per
        /// round.
        /// </summary>
        private const int batchSize = 20;
        /// <summary>
        /// Delay between the first event entering an empty queue and the timed flush.
        /// </summary>
        private const int batchTimeoutMs = 5000;
        private System.Threading.Timer? batchTimer;
        private TelemetryRoutingConfig? routingConfig;

        /// <summary>
        /// Under the per-user local application data folder, so every manager instance and process
        /// of the same user shares it.
        /// </summary>
        private static readonly string telemetryPersistenceDirectory =
            System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Welvidex", "Licensing");
        private static readonly string telemetryPersistencePath =
            System.IO.Path.Combine(telemetryPersistenceDirectory, "telemetry.bin");
        /// <summary>
        /// 2 MiB, that is 2,097,152 bytes; trimming brings the file down to at most half of that.
        /// </summary>
        private static readonly long maxPersistenceFileSizeBytes = 2 * 1024 * 1024;
        private static readonly long cleanupTargetSizeBytes = maxPersistenceFileSizeBytes / 2;
        /// <summary>
        /// Every file must start with these bytes; ReadAllRecords deletes a file that does not.
        /// </summary>
        private static readonly byte[] PersistenceMagic = new byte[] { 0x47, 0x52, 0x54, 0x4C }; // "GRTL"
        private const byte PersistenceVersion = 1;
        private const int PersistenceHeaderSize = 5; // 4 bytes magic + 1 byte version
        private const int RecordOverheadSize = 8; // 4 bytes length prefix + 4 bytes CRC32

        /// <summary>
        /// Can split CamelCase into lower snake_case, then strips a suffix, then truncates. Null or
        /// empty input is returned as it is.
        /// </summary>
        private static string FormatTelemetryText(string? text, int maxLength, bool addUnderscoresAndLower, string? suffixToRemove = null)
        {
            if (string.IsNullOrEmpty(text))
                return text!;

            string result = text;

            if (addUnderscoresAndLower)
            {
                List<char> chars = new List<char>();

                chars.Add(text[0]);
                for (int i = 1; i < text.Length; i++)
                {
                    char previousChar = text[i - 1];
                    char currentChar = text[i];
                    if (char.IsUpper(currentChar))
                    {
                        // An underscore is inserted only at a lower-to-upper or digit-to-upper
                        // change, so runs of capitals stay joined: "OpenURLFile" becomes
                        // "open_urlfile" and "v2Beta" becomes "v2_beta".
                        if (char.IsLower(previousChar) || char.IsDigit(previousChar))
                            chars.Add('_');
                    }
                    chars.Add(currentChar);
                }
                // ToLower here follows the current culture.
                result = new string(chars.ToArray()).ToLower();
            }

            // Suffix removal happens before truncation, so it looks at the whole converted text.
            if (!string.IsNullOrEmpty(suffixToRemove) && result.EndsWith(suffixToRemove))
            {
                result = result.Substring(0, result.Length - suffixToRemove.Length);
            }

            if (result.Length > maxLength)
            {
                result = result.Substring(0, maxLength);
            }

            return result;
        }

        /// <summary>
        /// Reflection-based JSON writer. Property names are lowercased, arrays and
        /// Dictionary&lt;string,string&gt; values become JSON arrays and objects, and every other
        /// value becomes a JSON string.
        /// </summary>
        private static string SerializeJSON(object obj)
        {
            // A null object has no type, so it is written as an empty string rather than as null.
            PropertyInfo[]? properties = obj?.GetType()?.GetProperties();
            if (properties == null || properties.Length == 0)
                return string.Empty;

            string json = "{";
            bool isFirstProp = true;
            foreach (PropertyInfo pi in properties)
            {
                if (pi != null && pi.Name != null)
                {
                    if (!isFirstProp)
                        json += ",";

                    // Lowercasing turns property Client_Id into "client_id" and Events into
                    // "events".
                    json += "\"" + pi.Name.ToLower() + "\":";

                    // If it's an array, serialize each element
                    if (pi.PropertyType.IsArray)
                    {
                        // Each array element is serialized recursively as an object of its own.
                        Array array = (pi.GetValue(obj) as Array)!;
                        json += "[";
                        bool isFirstElement = true;
                        foreach (var element in array)
                        {
                            if (!isFirstElement)
                                json += ",";

                            json += SerializeJSON(element); // Recursively serialize
                            isFirstElement = false;
                        }
                        json += "]";
                    }
                    else if (pi.PropertyType == typeof(Dictionary<string, string>))
                    {
                        Dictionary<string, string> dictionary = (pi.GetValue(obj) as Dictionary<string, string>)!;

                        json += "{";
                        bool isFirstKvp = true;
                        foreach (var kvp in dictionary)
                        {
                            // Pairs with a null key or value are skipped, and the comma logic
                            // counts only the pairs actually written.
                            if (kvp.Key != null && kvp.Value != null)
                            {
                                if (!isFirstKvp)
                                    json += ",";

                                json += ConsumptionRequest.JsonString(kvp.Key) + ":" + ConsumptionRequest.JsonString(kvp.Value);
                                isFirstKvp = false;
                            }
                        }
                        json += "}";
                    }
                    else
                    {
                        // Other values go through ToString and are quoted, so numbers and booleans
                        // come out as strings such as "True"; a null value becomes "".
                        string value = pi.GetValue(obj)?.ToString() ?? string.Empty;
                        json += ConsumptionRequest.JsonString(value);
                    }

                    isFirstProp= false;
                }
            }

            json += "}";

            return json;
        }

        /// <summary>
        /// The parameters whose values get snake_case formatting in ConvertSingleEvent.
        /// </summary>
        private static bool ShouldParameterValueBeFormatted(string parameterName)
        {
            return string.Equals("cmd_name", parameterName) || string.Equals("measure_time_name", parameterName)
                || string.Equals("param1", parameterName)
                || string.Equals("param2", parameterName)
                || string.Equals("param3", parameterName);
        }

        /// <summary>
        /// Returns the first IPv4 address in the DNS entry for the local host name, or null when
        /// only other address families are listed.
        /// </summary>
        private static string? GetUserIpAddress()
        {
            var hostEntry = Dns.GetHostEntry(Dns.GetHostName());
            foreach (var ip in hostEntry.AddressList)
            {
                if (ip.AddressFamily == AddressFamily.InterNetwork)
                    return ip.ToString();
            }
            return null;
        }

        /// <summary>
        /// True when either the configured address or the configured host answers a ping; each
        /// attempt waits up to 2000 ms.
        /// </summary>
        private static bool CheckInternetConnectivity()
            => Ping(Setting("RallaFen.PingAddress", "8.8.8.8")) || Ping(Setting("RallaFen.PingHost", "www.google.com"));

        /// <summary>
        /// An appSettings entry of the host program's config file, or the built-in value.
        /// </summary>
        private static string Setting(string name, string builtIn)
            => System.Configuration.ConfigurationManager.AppSettings[name] ?? builtIn;

        /// <summary>
        /// An empty address counts as unreachable without sending anything.
        /// </summary>
        private static bool Ping(string address)
        {
            if (string.IsNullOrEmpty(address))
                return false;

            try
            {
                using (Ping p = new Ping())
                {
                    var result = p.Send(address, 2000);
                    return result?.Status == IPStatus.Success;
                }
            }
            catch (PingException)
            {
                // Only PingException is caught here; other exceptions reach the caller.
                return false;
            }
        }

        /// <summary>
        /// Looks under a fixed key in HKEY_CURRENT_USER for a value named after DemoASRPath with
        /// "_TrialCode" appended, so path "X" reads value "X_TrialCode". A missing key, path or
        /// value gives an empty string.
        /// </summary>
        private string GetTrialId()
        {
            string regPath = "Software\\Welvidex\\License Manager\\";
            using RegistryKey? rkey = Registry.CurrentUser.OpenSubKey(regPath);

            if (rkey != null && !string.IsNullOrEmpty(DemoASRPath))
            {
                string demoCodeRegValue = DemoASRPath + "_TrialCode";
                object? value = rkey.GetValue(demoCodeRegValue);
                if (value != null)
                {
                    return value.ToString()!;
                }
            }
            return string.Empty;
        }

        private static string GetWindowsVersion()
        {
            try
            {
                // Reads the product version of kernel32.dll in the system directory.
                string kernelPath = Environment.SystemDirectory + "\\kernel32.dll";

                FileVersionInfo version = FileVersionInfo.GetVersionInfo(kernelPath);
                if (version != null)
                {
                    int major = version.ProductMajorPart;
                    int minor = version.ProductMinorPart;

                    // Maps 6.1, 6.2 and 6.3 to Windows 7, 8 and 8.1. Version 10.0 covers both
                    // Windows 10 and 11, which differ only in build number, and builds of 22000
                    // and above count as 11.
                    switch (major)
                    {
                        case 6:
                            if (minor == 1)
                                return "windows_7";
                            else if (minor == 2)
                                return "windows_8";
                            else if (minor == 3)
                                return "windows_8_1";
                            break;
                        case 10:
                            if (minor == 0)
                            {
                                if (version.ProductBuildPart >= 22000)
                                    return "windows_11";
                                else
                                    return "windows_10";
                            }
                            break;
                    }
                }
            }
            catch { }

            // An unrecognised version or any error while reading gives an empty string, and
            // ConvertSingleEvent then adds no OS parameter.
            return string.Empty;
        }
    }
}
