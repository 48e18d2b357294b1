namespace Welvidex.Updater.Service.Services
{
    /// <summary>
    /// Timer-based trigger for the Install Directory self-update monitor.
    /// </summary>
    class SelfUpdateTrigger : ISelfUpdateNotifier, IDisposable
    {
        private readonly ILogger<SelfUpdateTrigger> _logger;
        private Timer? _timer;
        private TimeSpan _interval;

        public SelfUpdateTrigger(ILogger<SelfUpdateTrigger> logger)
        {
            _logger = logger;
        }

        /// <summary>
        /// Starts the timer with the given interval.
        /// </summary>
        public void Start(TimerCallback callback, TimeSpan interval)
        {
            _interval = interval;
            _timer = new Timer(callback, null, interval, interval);
        }

        /// <summary>
        /// Fires the timer immediately (run callback now, then continue at interval).
        /// </summary>
        public void TriggerSelfUpdateCheck()
        {
            if (_timer is null) return;
            _logger.LogDebug(@"  Self-update check triggered early.");
            _timer.Change(TimeSpan.Zero, _interval);
        }

        public void Dispose()
        {
            _timer?.Dispose();
        }
    }
}
