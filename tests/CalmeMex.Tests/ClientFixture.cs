using System;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using CalmeMex.Desktop.Client;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Client.Support;

namespace CalmeMex.Tests
{
    /// <summary>
    /// The desktop client's main window as Program starts it, against the server stand-in; the UI
    /// is driven through its controls, with the message loop pumped while waiting.
    /// </summary>
    public sealed class ClientFixture : IDisposable
    {
        private readonly System.Windows.Forms.Timer _answers = new System.Windows.Forms.Timer { Interval = 100 };
        private readonly bool _ownsServer;
        private Func<Form, bool> _answer;

        public ClientFixture(ServerFixture server = null)
        {
            _ownsServer = server == null;
            Server = server ?? new ServerFixture();
            Settings.Default.Reset();
            Settings.Default["MimevelServiceURI"] = Server.Uri;
            _answers.Tick += (sender, e) =>
            {
                foreach (var form in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (_answer != null && form.Visible && _answer(form))
                    {
                        _answer = null;
                    }
                }
            };
            _answers.Start();
        }

        public ServerFixture Server { get; }

        public MainForm Main { get; private set; }

        public MainForm Start()
        {
            WindowsFormsSynchronizationContext.AutoInstall = false;
            SynchronizationContext.SetSynchronizationContext(new ThreadContext());
            Main = new MainForm();
            Main.Show();
            return Main;
        }

        public T Child<T>() where T : Form
        {
            return Main.MdiChildren.OfType<T>().FirstOrDefault(f => f.Visible);
        }

        public T WaitForChild<T>() where T : Form
        {
            return TestPrograms.WaitFor(Child<T>, f => f != null);
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true).Single();
        }

        /// <summary>
        /// Logs on through the login page as a user would.
        /// </summary>
        public void LogOn(string userName, string password)
        {
            var login = WaitForChild<LoginForm>();
            Find<TextBox>(login, "textBoxUserName").Text = userName;
            Find<TextBox>(login, "textBoxPassword").Text = password;
            Find<Button>(login, "buttonLogin").PerformClick();
        }

        public BookmarkList Vault()
        {
            var vault = TestPrograms.WaitFor(() => SystemListener.VaultForm, v => v != null && v.Visible);
            var list = Find<BookmarkList>(vault, "bookmarkList");
            TestPrograms.WaitFor(() => list.Bookmarks, b => b != null && b.Any());
            return list;
        }

        /// <summary>
        /// Acts on the next form (a dialog or a message box) that the client shows, from inside its
        /// modal loop; the action says whether it took the form.
        /// </summary>
        public void WhenShown(Func<Form, bool> action)
        {
            _answer = action;
        }

        /// <summary>
        /// Presses a button of the next message box (or dialog) that shows one with this text.
        /// </summary>
        public void Answer(string buttonText)
        {
            WhenShown(form =>
            {
                var button = form.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", string.Empty) == buttonText);
                button?.PerformClick();
                return button != null;
            });
        }

        /// <summary>
        /// Hands continuations to this test's thread, as WindowsFormsSynchronizationContext does
        /// on the program's one UI thread; under Mono that one posts to the thread that made it
        /// first, and xunit may run each test on another, so it is not installed here.
        /// </summary>
        private sealed class ThreadContext : SynchronizationContext
        {
            private readonly Control _control = new Control();

            public ThreadContext()
            {
                _control.CreateControl();
            }

            public override void Post(SendOrPostCallback d, object state) => _control.BeginInvoke(d, state);

            public override void Send(SendOrPostCallback d, object state) => _control.Invoke(d, state);
        }

        public void Dispose()
        {
            _answers.Dispose();
            if (Main != null)
            {
                if (SystemListener.VaultForm != null)
                {
                    SystemListener.StopListeningToEvents();
                }
                Main.Dispose();
                BhoSignalrServer.StopServer();
            }
            SystemListener.VaultForm = null;
            SystemListener.AdminForm = null;
            if (_ownsServer)
            {
                Server.Dispose();
            }
        }
    }
}
