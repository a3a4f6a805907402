// Stand-in for the ASP.NET SignalR 2 server and its OWIN self-host (not served here): an
// HttpListener that speaks the SignalR 2 protocol of Microsoft.AspNet.SignalR.Client 2.4 in the
// long-polling transport (other transports are refused with 400, so the client falls back to it),
// invokes hub methods with positional JSON arguments and delivers calls to clients.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Web;
using Microsoft.AspNet.SignalR;
using Microsoft.AspNet.SignalR.Hubs;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Owin
{
    public interface IAppBuilder
    {
        IDictionary<string, object> Properties { get; }
    }

    public static class OwinExtensions
    {
        /// <summary>
        /// Serves every hub of the loaded assemblies at /signalr.
        /// </summary>
        public static IAppBuilder MapSignalR(this IAppBuilder builder)
        {
            return builder.MapSignalR("/signalr");
        }

        public static IAppBuilder MapSignalR(this IAppBuilder builder, string path)
        {
            builder.Properties["signalr.path"] = path.TrimEnd('/') + "/";
            return builder;
        }
    }
}

namespace Microsoft.Owin.Hosting
{
    using global::Owin;

    public static class WebApp
    {
        /// <summary>
        /// Starts listening at the URL (http://localhost:port/); disposing the result stops it.
        /// </summary>
        public static IDisposable Start(string url, Action<IAppBuilder> startup)
        {
            var builder = new AppBuilder();
            startup(builder);
            var path = builder.Properties.TryGetValue("signalr.path", out var value) ? (string)value : "/signalr/";
            return new PersistentConnectionServer(url, path);
        }

        private class AppBuilder : IAppBuilder
        {
            public IDictionary<string, object> Properties { get; } = new Dictionary<string, object>();
        }
    }
}

namespace Microsoft.AspNet.SignalR
{
    internal sealed class PersistentConnectionServer : IDisposable
    {
        /// <summary>
        /// A poll is answered empty after 30 seconds here, while SignalR holds it for the
        /// ConnectionTimeout of 110 seconds that negotiate still advertises.
        /// </summary>
        private const int PollTimeoutMilliseconds = 30000;
        private const int DisconnectTimeoutMilliseconds = 30000;
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _path;
        private readonly Dictionary<string, ClientConnection> _connections = new Dictionary<string, ClientConnection>();
        private readonly Dictionary<string, Type> _hubs;

        public PersistentConnectionServer(string url, string path)
        {
            _path = path;
            _hubs = AppDomain.CurrentDomain.GetAssemblies()
                .SelectMany(TypesOf)
                .Where(t => typeof(Hub).IsAssignableFrom(t) && !t.IsAbstract)
                .ToDictionary(HubNameOf, t => t, StringComparer.OrdinalIgnoreCase);
            _listener.Prefixes.Add(url.EndsWith("/") ? url : url + "/");
            _listener.Start();
            Instance = this;
            new Thread(Listen) { IsBackground = true, Name = "SignalR stand-in" }.Start();
        }

        public static PersistentConnectionServer Instance { get; private set; }

        public static string HubNameOf(Type hubType)
        {
            return hubType.GetCustomAttribute<HubNameAttribute>()?.HubName ?? hubType.Name;
        }

        private static IEnumerable<Type> TypesOf(Assembly assembly)
        {
            try
            {
                return assembly.GetTypes();
            }
            catch (ReflectionTypeLoadException e)
            {
                return e.Types.Where(t => t != null);
            }
        }

        private sealed class ClientConnection
        {
            public string Id;
            public int MessageId;
            public readonly List<JObject> Pending = new List<JObject>();
            public HttpListenerResponse Poll;
            public Timer PollTimer;
            public Timer GoneTimer;
        }

        private void Listen()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = _listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                Task.Run(() => Handle(context));
            }
        }

        private void Handle(HttpListenerContext context)
        {
            var request = context.Request;
            var response = context.Response;
            try
            {
                var path = request.Url.AbsolutePath;
                if (!path.StartsWith(_path, StringComparison.OrdinalIgnoreCase))
                {
                    Reply(response, 404, "Not found");
                    return;
                }
                var action = path.Substring(_path.Length).Trim('/');
                var transport = request.QueryString["transport"];
                if (action != "negotiate" && action != "ping" && transport != "longPolling")
                {
                    Reply(response, 400, "Transport not supported");
                    return;
                }
                var token = request.QueryString["connectionToken"];
                switch (action)
                {
                    case "negotiate":
                        Negotiate(response);
                        break;
                    case "ping":
                        Reply(response, 200, "{\"Response\":\"pong\"}");
                        break;
                    case "connect":
                    // A reconnect gets the same answer as a connect and no hub hears of it,
                    // whereas SignalR calls OnReconnected on the subscribed hubs; this stub's Hub
                    // has no such method.
                    case "reconnect":
                        Reply(response, 200, JsonConvert.SerializeObject(new { C = Next(token), S = 1, M = new object[0] }));
                        break;
                    case "start":
                        Reply(response, 200, "{\"Response\":\"started\"}");
                        // OnConnected runs on every hub type found, one after another, whereas
                        // SignalR calls it only on the hubs the client named in its
                        // connectionData.
                        RunHubs(token, hub => hub.OnConnected());
                        break;
                    case "poll":
                        Poll(token, response);
                        break;
                    case "send":
                        Send(token, new StreamReader(request.InputStream).ReadToEnd(), response);
                        break;
                    case "abort":
                        Abort(token);
                        Reply(response, 200, string.Empty);
                        break;
                    default:
                        Reply(response, 404, "Not found");
                        break;
                }
            }
            catch (Exception e)
            {
                try
                {
                    Reply(response, 500, e.Message);
                }
                catch (Exception)
                {
                    // The client has gone.
                }
            }
        }

        private void Negotiate(HttpListenerResponse response)
        {
            var connection = new ClientConnection { Id = Guid.NewGuid().ToString() };
            lock (_connections)
            {
                _connections[connection.Id] = connection;
            }
            // KeepAliveTimeout is sent as null, so the client watches for no keep-alives, while
            // SignalR's defaults advertise 20 seconds; the disconnect, connection and
            // transport-connect timeouts match SignalR's defaults.
            Reply(response, 200, JsonConvert.SerializeObject(new
            {
                Url = _path.TrimEnd('/'),
                ConnectionToken = connection.Id,
                ConnectionId = connection.Id,
                KeepAliveTimeout = (double?)null,
                DisconnectTimeout = DisconnectTimeoutMilliseconds / 1000.0,
                ConnectionTimeout = 110.0,
                TryWebSockets = false,
                ProtocolVersion = "2.0",
                TransportConnectTimeout = 5.0,
                LongPollDelay = 0.0
            }));
        }

        private ClientConnection Find(string token)
        {
            lock (_connections)
            {
                return token != null && _connections.TryGetValue(token, out var connection) ? connection : null;
            }
        }

        private string Next(string token)
        {
            var connection = Find(token);
            return connection == null ? "0" : Interlocked.Increment(ref connection.MessageId).ToString();
        }

        private void Poll(string token, HttpListenerResponse response)
        {
            var connection = Find(token);
            if (connection == null)
            {
                Reply(response, 200, "{\"T\":1,\"M\":[]}");
                return;
            }
            lock (connection)
            {
                connection.GoneTimer?.Dispose();
                connection.Poll = response;
                if (connection.Pending.Count > 0)
                {
                    Flush(connection);
                    return;
                }
                connection.PollTimer = new Timer(state =>
                {
                    lock (connection)
                    {
                        if (connection.Poll == response)
                        {
                            Flush(connection);
                        }
                    }
                }, null, PollTimeoutMilliseconds, Timeout.Infinite);
            }
        }

        /// <summary>
        /// Answers the connection's pending poll with its queued messages (none after a timeout).
        /// </summary>
        private void Flush(ClientConnection connection)
        {
            var response = connection.Poll;
            connection.Poll = null;
            connection.PollTimer?.Dispose();
            connection.PollTimer = null;
            var messages = connection.Pending.ToArray();
            connection.Pending.Clear();
            connection.GoneTimer = new Timer(state => Abort(connection.Id, false), null, DisconnectTimeoutMilliseconds, Timeout.Infinite);
            Reply(response, 200, JsonConvert.SerializeObject(new { C = Interlocked.Increment(ref connection.MessageId).ToString(), M = messages }));
        }

        public void SendToClient(string connectionId, string hubName, string method, object[] args)
        {
            List<ClientConnection> targets;
            lock (_connections)
            {
                targets = connectionId == null ? _connections.Values.ToList() : _connections.Values.Where(c => c.Id == connectionId).ToList();
            }
            var message = JObject.FromObject(new { H = hubName, M = method, A = args });
            foreach (var connection in targets)
            {
                lock (connection)
                {
                    connection.Pending.Add(message);
                    if (connection.Poll != null)
                    {
                        Flush(connection);
                    }
                }
            }
        }

        private void Send(string token, string body, HttpListenerResponse response)
        {
            var invocation = JObject.Parse(HttpUtility.ParseQueryString(body)["data"]);
            var id = (string)invocation["I"];
            var connection = Find(token);
            try
            {
                if (connection == null)
                {
                    throw new InvalidOperationException("Unknown connection.");
                }
                if (!_hubs.TryGetValue((string)invocation["H"], out var hubType))
                {
                    throw new InvalidOperationException($"'{invocation["H"]}' Hub could not be resolved.");
                }
                var arguments = ((JArray)invocation["A"] ?? new JArray()).ToList();
                var method = hubType.GetMethods(BindingFlags.Public | BindingFlags.Instance)
                    .FirstOrDefault(m => string.Equals(m.Name, (string)invocation["M"], StringComparison.OrdinalIgnoreCase) && m.GetParameters().Length == arguments.Count)
                    ?? throw new InvalidOperationException($"'{invocation["M"]}' method could not be resolved.");
                var parameters = method.GetParameters().Select((p, i) => arguments[i].ToObject(p.ParameterType)).ToArray();
                using (var hub = CreateHub(hubType, connection.Id))
                {
                    var result = method.Invoke(hub, parameters);
                    if (result is Task task)
                    {
                        task.Wait();
                        result = task.GetType().IsGenericType ? task.GetType().GetProperty("Result").GetValue(task) : null;
                    }
                    Reply(response, 200, method.ReturnType == typeof(void) || method.ReturnType == typeof(Task)
                        ? JsonConvert.SerializeObject(new { I = id })
                        : JsonConvert.SerializeObject(new { I = id, R = result }));
                }
            }
            catch (Exception e)
            {
                // The exception's own message goes to the client here, while SignalR, whose
                // detailed errors are off by default, sends a generic message unless a
                // HubException was thrown.
                Reply(response, 200, JsonConvert.SerializeObject(new { I = id, E = (e.InnerException ?? e).Message }));
            }
        }

        private Hub CreateHub(Type hubType, string connectionId)
        {
            var hub = (Hub)Activator.CreateInstance(hubType);
            hub.Context = new HubCallerContext(connectionId);
            hub.Clients = new HubCallerConnectionContext(HubNameOf(hubType), connectionId);
            return hub;
        }

        private void RunHubs(string token, Func<Hub, Task> call)
        {
            var connection = Find(token);
            if (connection == null)
            {
                return;
            }
            foreach (var hubType in _hubs.Values)
            {
                using (var hub = CreateHub(hubType, connection.Id))
                {
                    call(hub).Wait();
                }
            }
        }

        /// <summary>
        /// Ends a connection that asked to stop or, after the disconnect timeout without a poll,
        /// one whose client has gone.
        /// </summary>
        private void Abort(string token, bool stopCalled = true)
        {
            var connection = Find(token);
            if (connection == null)
            {
                return;
            }
            connection.GoneTimer?.Dispose();
            RunHubs(token, hub => hub.OnDisconnected(stopCalled));
            lock (_connections)
            {
                _connections.Remove(connection.Id);
            }
            lock (connection)
            {
                if (connection.Poll != null)
                {
                    Flush(connection);
                }
            }
        }

        private static void Reply(HttpListenerResponse response, int status, string body)
        {
            var bytes = Encoding.UTF8.GetBytes(body);
            response.StatusCode = status;
            response.ContentType = "application/json; charset=UTF-8";
            response.ContentLength64 = bytes.Length;
            response.OutputStream.Write(bytes, 0, bytes.Length);
            response.Close();
        }

        public void Dispose()
        {
            if (Instance == this)
            {
                Instance = null;
            }
            lock (_connections)
            {
                foreach (var connection in _connections.Values)
                {
                    lock (connection)
                    {
                        if (connection.Poll != null)
                        {
                            Flush(connection);
                        }
                    }
                }
                _connections.Clear();
            }
            _listener.Close();
        }
    }
}
