/*
 * Hosts a SignalR endpoint on a local port for browser add-ons and routes their calls. SignalR
 * builds a new hub object for each call, so connections and received messages live in static
 * collections shared by every call. StartServer must succeed before an add-on can connect;
 * StopServer ends hosting. Script requests go to MainForm.ScriptService and are ignored while it
 * is null.
 */
using System;
using System.Collections.Concurrent;
using System.Reflection;
using System.Threading.Tasks;
using log4net;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;
using Microsoft.Owin.Hosting;
using Owin;

namespace CalmeMex.Desktop.Client.Support
{
    /// <summary>
    /// Hosts the hub that the browser add-ons connect to, at the first free port of 42042 to 42052.
    /// </summary>
    public static class BhoSignalrServer
    {
        /// <summary>
        /// Both ends are included, so eleven ports are tried.
        /// </summary>
        public const int FirstPort = 42042;
        public const int LastPort = 42052;
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private static IDisposable _server;

        /// <summary>
        /// 0 until a start succeeds, and still holds the last port after StopServer.
        /// </summary>
        public static int Port { get; private set; }

        public static void StartServer()
        {
            // Tried in order, and the first port that binds wins; with 42042 taken and 42043 free,
            // Port becomes 42043.
            for (var port = FirstPort; port <= LastPort; port++)
            {
                try
                {
                    // MapSignalR serves the hubs at its default path, /signalr.
                    _server = WebApp.Start($"http://localhost:{port}/", app => app.MapSignalR());
                    Port = port;
                    log.Info($"BHO server listening on port {port}");
                    return;
                }
                catch (Exception e)
                {
                    // A failed bind is logged and the next port is tried.
                    log.Debug($"Port {port} not available: {e.Message}");
                }
            }
            // Reached only when all eleven ports have failed.
            throw new InvalidOperationException($"No free port between {FirstPort} and {LastPort} for the BHO server.");
        }

        public static void StopServer()
        {
            // Does nothing if no server was started or it is already stopped, since _server is
            // then null.
            _server?.Dispose();
            _server = null;
            log.Info("BHO server stopped");
        }
    }

    /// <summary>
    /// What the browser add-on calls: scripts for pages, desktop requests, logging and messages.
    /// </summary>
    [HubName("messagingHub")]
    public class MessagingHub : Hub
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// The connected add-ons and when each connected.
        /// </summary>
        public static ConcurrentDictionary<string, DateTime> Connections { get; } = new ConcurrentDictionary<string, DateTime>();

        /// <summary>
        /// The text messages received from add-ons, newest last.
        /// </summary>
        public static ConcurrentQueue<string> Messages { get; } = new ConcurrentQueue<string>();

        public override Task OnConnected()
        {
            // Keyed by connection id; the indexer overwrites the time for an id that is already
            // present.
            Connections[Context.ConnectionId] = DateTime.Now;
            log.Info($"Add-on connected: {Context.ConnectionId}");
            return base.OnConnected();
        }

        public override Task OnDisconnected(bool stopCalled)
        {
            // TryRemove ignores an id that is absent, so this and DisconnectMe may both run for
            // one connection.
            Connections.TryRemove(Context.ConnectionId, out _);
            return base.OnDisconnected(stopCalled);
        }

        /// <summary>
        /// Answers only the caller, and only when a script exists for the url; otherwise the add-on
        /// gets no reply.
        /// </summary>
        public void TryGetScript(string url)
        {
            var script = MainForm.ScriptService?.GetScript(url);
            if (script != null)
            {
                log.Info($"Sending script for {url} to {Context.ConnectionId}");
                // RunScript is resolved by name on the client at run time, so the add-on needs a
                // handler with that exact name.
                Clients.Caller.RunScript(script);
            }
        }

        public void RunDesktopScript(string url)
        {
            MainForm.ScriptService?.RunDesktopScript(url);
        }

        public void Log(string message, string level)
        {
            var text = $"BHO {Context.ConnectionId}: {message}";
            // Levels match exactly and case-sensitively; any other value, null included, is logged
            // as info.
            switch (level)
            {
                case "ERROR":
                    log.Error(text);
                    break;
                case "WARN":
                    log.Warn(text);
                    break;
                case "DEBUG":
                    log.Debug(text);
                    break;
                default:
                    log.Info(text);
                    break;
            }
        }

        public void Send(string message)
        {
            log.Info($"Message from {Context.ConnectionId}: {message}");
            // Each entry is stamped with the local time in long time format and the sender's id.
            Messages.Enqueue($"{DateTime.Now:T} {Context.ConnectionId}: {message}");
        }

        public void DisconnectMe()
        {
            // Only forgets the connection here; the SignalR connection stays open until the add-on
            // closes it.
            Connections.TryRemove(Context.ConnectionId, out _);
            log.Info($"Add-on disconnected: {Context.ConnectionId}");
        }

        /// <summary>
        /// Has one add-on run a script on its page.
        /// </summary>
        public static void SendScript(string connectionId, string script)
        {
            // Goes through the global connection manager, so it works outside any hub call.
            GlobalHost.ConnectionManager.GetHubContext<MessagingHub>().Clients.Client(connectionId).RunScript(script);
        }
    }
}
