// Stand-in for the ASP.NET SignalR 2 server (not served here): the hub types that a server's own
// hubs derive from and call.
using System;
using System.Dynamic;
using System.Threading.Tasks;

namespace Microsoft.AspNet.SignalR.Hubs
{
    /// <summary>
    /// The name under which clients reach a hub.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class HubNameAttribute : Attribute
    {
        /// <summary>
        /// A null or empty name is kept as given in this stub, unlike SignalR, which throws
        /// ArgumentNullException; HubNameOf then falls back to the class name only when the name is
        /// null.
        /// </summary>
        public HubNameAttribute(string hubName)
        {
            HubName = hubName;
        }

        public string HubName { get; }
    }

    public interface IHubConnectionContext<T>
    {
        T All { get; }
        T Client(string connectionId);
    }

    public interface IHubCallerConnectionContext<T> : IHubConnectionContext<T>
    {
        T Caller { get; }
    }

    /// <summary>
    /// Calls a client method on one connection or on all: proxy.RunScript(text) queues the call.
    /// </summary>
    internal class ClientProxy : DynamicObject
    {
        private readonly string _hubName;
        private readonly string _connectionId;

        public ClientProxy(string hubName, string connectionId)
        {
            _hubName = hubName;
            _connectionId = connectionId;
        }

        public override bool TryInvokeMember(InvokeMemberBinder binder, object[] args, out object result)
        {
            PersistentConnectionServer.Instance?.SendToClient(_connectionId, _hubName, binder.Name, args);
            result = Task.FromResult<object>(null);
            return true;
        }
    }

    internal class HubCallerConnectionContext : IHubCallerConnectionContext<object>
    {
        private readonly string _hubName;
        private readonly string _callerId;

        public HubCallerConnectionContext(string hubName, string callerId)
        {
            _hubName = hubName;
            _callerId = callerId;
        }

        public object Caller => new ClientProxy(_hubName, _callerId);

        public object All => new ClientProxy(_hubName, null);

        /// <summary>
        /// A null connection id reaches every connection in this stub, because the server reads a
        /// null id as all of them; SignalR throws ArgumentException for a null or empty id.
        /// </summary>
        public object Client(string connectionId)
        {
            return new ClientProxy(_hubName, connectionId);
        }
    }
}

namespace Microsoft.AspNet.SignalR
{
    using Microsoft.AspNet.SignalR.Hubs;

    public class HubCallerContext
    {
        public HubCallerContext(string connectionId)
        {
            ConnectionId = connectionId;
        }

        public string ConnectionId { get; }
    }

    /// <summary>
    /// Base of a server's hubs. A new instance serves each call, as in SignalR.
    /// </summary>
    public abstract class Hub : IDisposable
    {
        public IHubCallerConnectionContext<dynamic> Clients { get; set; }

        public HubCallerContext Context { get; set; }

        public virtual Task OnConnected()
        {
            return Task.FromResult(0);
        }

        public virtual Task OnDisconnected(bool stopCalled)
        {
            return Task.FromResult(0);
        }

        public void Dispose()
        {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing)
        {
        }
    }

    public interface IHubContext
    {
        IHubConnectionContext<dynamic> Clients { get; }
    }

    public interface IConnectionManager
    {
        IHubContext GetHubContext<T>() where T : Hub;
    }

    /// <summary>
    /// Reaches a hub's clients from outside a hub call.
    /// </summary>
    public static class GlobalHost
    {
        public static IConnectionManager ConnectionManager { get; } = new HubConnectionManager();

        private class HubConnectionManager : IConnectionManager
        {
            public IHubContext GetHubContext<T>() where T : Hub
            {
                return new HubContext(PersistentConnectionServer.HubNameOf(typeof(T)));
            }
        }

        private class HubContext : IHubContext
        {
            public HubContext(string hubName)
            {
                Clients = new HubCallerConnectionContext(hubName, null);
            }

            public IHubConnectionContext<dynamic> Clients { get; }
        }
    }
}
