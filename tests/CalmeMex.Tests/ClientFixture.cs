using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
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
        private readonly System.Windows.Forms.Timer _timer = new System.Windows.Forms.Timer { Interval = 100 };
        private readonly Queue<(Func<Form, bool> Matches, Action<Form> Act)> _answers = new Queue<(Func<Form, bool>, Action<Form>)>();
        private readonly bool _ownsServer;
        private DateTime _unanswered = DateTime.MaxValue;

        /// <summary>
        /// A restart keeps the settings that the last client saved.
        /// </summary>
        public ClientFixture(ServerFixture server = null, bool restart = false)
        {
            _ownsServer = server == null;
            Server = server ?? new ServerFixture();
            if (restart)
            {
                Settings.Default.Reload();
            }
            else
            {
                Settings.Default.Reset();
            }
            Settings.Default["MimevelServiceURI"] = Server.Uri;
            _timer.Tick += (sender, e) => AnswerNext();
            _timer.Start();
        }

        /// <summary>
        /// Acts on the first shown form that the next answer matches, outside the timer's own
        /// handler, so that a dialog it opens gets the answer after it. A modal form that no
        /// answer takes for 20 seconds is closed, so that a test fails rather than hangs.
        /// </summary>
        private void AnswerNext()
        {
            var forms = Application.OpenForms.Cast<Form>().Where(f => f.Visible).ToList();
            if (_answers.Count > 0 && forms.FirstOrDefault(_answers.Peek().Matches) is Form form)
            {
                _unanswered = DateTime.MaxValue;
                var act = _answers.Dequeue().Act;
                form.BeginInvoke(new Action(() => act(form)));
                return;
            }
            var modal = forms.LastOrDefault(f => f.Modal);
            if (modal == null)
            {
                _unanswered = DateTime.MaxValue;
            }
            else if (_unanswered == DateTime.MaxValue)
            {
                _unanswered = DateTime.Now;
            }
            else if (DateTime.Now - _unanswered > TimeSpan.FromSeconds(20))
            {
                modal.Close();
            }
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
        /// Acts on the next form of this type that the client shows, from inside its modal loop.
        /// </summary>
        public void WhenShown<T>(Action<T> act) where T : Form
        {
            _answers.Enqueue((f => f is T, f => act((T)f)));
        }

        /// <summary>
        /// Presses a button of the next message box (or dialog) that shows one with this text,
        /// and has this caption when one is given.
        /// </summary>
        public void Answer(string buttonText, string caption = null)
        {
            Button ButtonOf(Form form) => form.Controls.OfType<Button>().FirstOrDefault(b => b.Text.Replace("&", string.Empty) == buttonText);
            _answers.Enqueue((f => ButtonOf(f) != null && (caption == null || f.Text == caption), f => ButtonOf(f).PerformClick()));
        }

        /// <summary>
        /// Whether every answer was used.
        /// </summary>
        public bool Answered => _answers.Count == 0;

        /// <summary>
        /// A designer field of a form or control, such as a tool strip button.
        /// </summary>
        public static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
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
            // A test may have made touching a form from another thread fail, as on Windows.
            Control.CheckForIllegalCrossThreadCalls = false;
            _timer.Dispose();
            if (Main != null)
            {
                if (SystemListener.VaultForm != null)
                {
                    SystemListener.StopListeningToEvents();
                }
                // As closing the window does; a monitor left running would read the settings
                // while the next test resets them, and an icon left in the tray (Mono does not
                // dispose it with the form) would close its balloon from the finalizer.
                Field<ConnectionMonitor>(Main, "_monitor")?.Stop();
                Main.NotifyIcon.Visible = false;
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
