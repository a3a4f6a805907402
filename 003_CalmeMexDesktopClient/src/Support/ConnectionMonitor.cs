/*
 * Pings the service at the configured address and raises ConnectionStateChanged only when the
 * answer differs from the previous one. StartAsync awaits a first check, then leaves a loop on the
 * thread pool that checks again every Interval until Stop cancels the token. Because of
 * ConfigureAwait(false), handlers may run off the UI thread.
 */
using System;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Service.ServiceProvider;
using log4net;

namespace CalmeMex.Desktop.Client.Support
{
    /// <summary>
    /// Watches whether the server answers and reports each change.
    /// </summary>
    public class ConnectionMonitor
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private readonly CancellationTokenSource _stop = new CancellationTokenSource();
        /// <summary>
        /// Null until the first check, so the first result is always reported, whether online or
        /// offline.
        /// </summary>
        private bool? _online;

        public event EventHandler<ConnectionStateChangedEventArgs> ConnectionStateChanged;

        /// <summary>
        /// Read on every pass, so a change takes effect after the delay already running.
        /// </summary>
        public TimeSpan Interval { get; set; } = TimeSpan.FromSeconds(5);

        /// <summary>
        /// Checks once, reporting the state, then keeps checking in the background.
        /// </summary>
        public async Task StartAsync()
        {
            await CheckAsync().ConfigureAwait(false);
            // Not awaited: StartAsync returns after the first check while this loop keeps running.
            Task.Run(async () =>
            {
                while (!_stop.IsCancellationRequested)
                {
                    try
                    {
                        // Cancelling ends the loop during the wait rather than after it.
                        await Task.Delay(Interval, _stop.Token).ConfigureAwait(false);
                    }
                    catch (TaskCanceledException)
                    {
                        return;
                    }
                    await CheckAsync().ConfigureAwait(false);
                }
            });
        }

        private async Task CheckAsync()
        {
            var online = await new MimevelServiceClient(Settings.Default.MimevelServiceURI).PingAsync().ConfigureAwait(false);
            // For the results offline, offline, online, the event fires twice: once for the first
            // result and once for the change.
            if (online == _online)
            {
                return;
            }
            _online = online;
            log.Info(online ? "Server online" : "Server offline");
            // A failing handler is logged so it does not end the polling loop.
            try
            {
                ConnectionStateChanged?.Invoke(this, new ConnectionStateChangedEventArgs { Online = online });
            }
            catch (Exception e)
            {
                log.Error("Error handling a connection change", e);
            }
        }

        public void Stop()
        {
            // The token source stays cancelled, so a later StartAsync would check once and then
            // not loop.
            _stop.Cancel();
        }
    }
}
