using System;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client.Support
{
    /// <summary>
    /// Keeps the client to one instance per user: the first start claims a loopback port named by
    /// the application identifier, and a second start asks it there to show itself, which the
    /// running client receives as the window message WM_SHOW_THIS_APP.
    /// </summary>
    public class SingleAppRunHelper : IDisposable
    {
        private static readonly MethodInfo _wndProc = typeof(Control).GetMethod("WndProc", BindingFlags.Instance | BindingFlags.NonPublic);
        private readonly int _port;
        private TcpListener _listener;

        public SingleAppRunHelper(string appIdentifier)
        {
            var hash = 17;
            foreach (var c in appIdentifier)
            {
                hash = unchecked(hash * 31 + c);
            }
            hash &= 0x7FFFFFFF;
            // The range of registered window messages, as RegisterWindowMessage hands out.
            WM_SHOW_THIS_APP = 0xC000 + hash % 0x3FFF;
            _port = 49152 + hash % 16000;
        }

        public int WM_SHOW_THIS_APP { get; }

        public bool ClaimFirstInstance()
        {
            try
            {
                _listener = new TcpListener(IPAddress.Loopback, _port);
                _listener.Start();
            }
            catch (SocketException)
            {
                _listener = null;
                return false;
            }
            _listener.BeginAcceptTcpClient(ShowRequested, null);
            return true;
        }

        public void ShowFirstInstance()
        {
            using (var client = new TcpClient())
            {
                client.Connect(IPAddress.Loopback, _port);
            }
        }

        private void ShowRequested(IAsyncResult result)
        {
            try
            {
                _listener.EndAcceptTcpClient(result).Close();
                _listener.BeginAcceptTcpClient(ShowRequested, null);
            }
            catch (ObjectDisposedException)
            {
                return;
            }
            var form = Application.OpenForms.Count > 0 ? Application.OpenForms[0] : null;
            form?.BeginInvoke(new MethodInvoker(() => _wndProc.Invoke(form, new object[] { Message.Create(form.Handle, WM_SHOW_THIS_APP, IntPtr.Zero, IntPtr.Zero) })));
        }

        public void Dispose()
        {
            _listener?.Stop();
        }
    }
}
