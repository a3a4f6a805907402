/*
 * Connects the helper object to a desktop client running on the same machine through a SignalR hub
 * named messagingHub, and relays calls both ways. Outgoing methods invoke hub methods by name, and
 * the hub's RunScript message is passed to the owning BHO. A connection is attempted only when a
 * process named CalmeMex.Desktop.Client exists, by trying ports 42042 to 42052 in turn inside the
 * constructor. Outgoing calls are skipped silently while Disconnected is true.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using Microsoft.AspNet.SignalR.Client;

namespace CalmeMex.Desktop.BHO
{
    public class SignalRClient 
    {
        private IHubProxy HubProxy { get; set; }
        private HubConnection Connection { get; set; }

        public string ClientId => Connection?.ConnectionId;
        /// <summary>
        /// True when the desktop process was not found at construction, no connection was made, or
        /// the connection has since left the Connected state; BHO uses it to decide when to build a
        /// new client.
        /// </summary>
        public bool Disconnected => !_desktopClientRunning || Connection == null || Connection.State != ConnectionState.Connected;

        private readonly BHO _theBho;
        private bool _desktopClientRunning = false;

        public SignalRClient(BHO desktopBho)
        {
            _theBho = desktopBho;
            if (DesktopClientRunning())
            {
                int firstPort = 42042;
                int lastPort = 42052;
                bool connected = false;
                int port = firstPort;

                // Each attempt builds a fresh connection and proxy. A faulted Start moves on to
                // the next port; for example, if 42042 and 42043 both refuse, the third attempt
                // uses 42044. An exception during setup is shown to the user and does not change
                // the port.
                while (!connected && port <= lastPort)
                {
                    try
                    {
                        Connection = new HubConnection($"http://localhost:{port}/signalr", useDefaultUrl: false);

                        HubProxy = Connection.CreateHubProxy("messagingHub");
                        HubProxy.On<string>("RunScript", script =>
                        {
                            _theBho.RunScript(script);
                        });

                        // Wait blocks the constructor, and so its caller, until this attempt
                        // finishes.
                        Connection.Start().ContinueWith(task =>
                        {
                            if (task.IsFaulted)
                            {
                                port++;
                            }
                            else
                            {
                                connected = true;
                            }
                        }).Wait();
                    }
                    catch (Exception e)
                    {
                        MessageBox.Show(e.Message, "Error Creating SignalR Client");
                    }
                }

                if (port > lastPort && !connected)
                {
                    MessageBox.Show("To try again, please ensure that your desktop client is running and restart Internet Explorer", "We have been unable to connect to your desktop client.");
                }
            }
        }

        /// <summary>
        /// Checked only at construction, and the result is cached, so Disconnected stays true even
        /// if the process starts later.
        /// </summary>
        private bool DesktopClientRunning()
        {
            var processes = Process.GetProcessesByName("CalmeMex.Desktop.Client").ToList();
            _desktopClientRunning = processes.Any();
            return _desktopClientRunning;
        }

        public void SendTextMessage(string message)
        {
            if (!Disconnected)
            {
                // The Task returned by Invoke is not awaited, so hub failures are not reported to
                // the caller.
                HubProxy.Invoke("Send", message);
            }
        }

        public void Log(string message, string level)
        {
            if (!Disconnected)
            {
                HubProxy.Invoke("Log", message, level);
            }
        }

        public void DisconnectMe()
        {
            if (!Disconnected)
            {
                HubProxy.Invoke("DisconnectMe");
            }
        }

        public void TryGetScript(string url)
        {
            if (!Disconnected)
            {
                HubProxy.Invoke("TryGetScript", url);
            }
        }

        public void RunDesktopScript(string url)
        {
            if (!Disconnected)
            {
                HubProxy.Invoke("RunDesktopScript", url);
            }
        }
    }
}
