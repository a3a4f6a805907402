using System;
using System.Collections.Concurrent;
using System.Linq;
using System.Reflection;
using System.Web;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Windows.Scripting;
using CalmeMex.Windows.Scripting.Web;
using log4net;

namespace CalmeMex.Desktop.Client.WebScriptStore
{
    /// <summary>
    /// The web logins' scripts by site, with the user's credentials filled in, which the browser
    /// add-on asks for. A site's script is handed out once within its replay window, so a page that
    /// reloads after logging in is not filled again.
    /// </summary>
    public class WebScriptService
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// How long a script handed out is not handed out again for the same site, unless its
        /// script sets a ReplayTimeout.
        /// </summary>
        public static readonly TimeSpan DefaultReplayWindow = TimeSpan.FromSeconds(30);

        private readonly ConcurrentDictionary<WebScriptIdentifier, DateTime> _history = new ConcurrentDictionary<WebScriptIdentifier, DateTime>();

        public MainForm MainForm { get; set; }

        /// <summary>
        /// For each site, the script of each of the user's accounts there.
        /// </summary>
        public ConcurrentDictionary<WebScriptIdentifier, ConcurrentDictionary<string, string>> ScriptDictionary { get; } =
            new ConcurrentDictionary<WebScriptIdentifier, ConcurrentDictionary<string, string>>();

        /// <summary>
        /// Raised when a browser asks for a new web template for a page.
        /// </summary>
        public event EventHandler<WebTemplateAddedEventArgs> WebTemplateAdded;

        private static WebScriptIdentifier Identify(string url)
        {
            try
            {
                return string.IsNullOrWhiteSpace(url) ? null : new WebScriptIdentifier(url);
            }
            catch (UriFormatException)
            {
                log.Warn($"Not a web address: {url}");
                return null;
            }
        }

        /// <summary>
        /// The stored identifier of the URL's site, which carries the site's settings.
        /// </summary>
        private WebScriptIdentifier Find(string url)
        {
            var identifier = Identify(url);
            return identifier == null ? null : ScriptDictionary.Keys.FirstOrDefault(k => k.Equals(identifier));
        }

        public void AddToScriptDictionary(string url, string script, string userName)
        {
            var identifier = Identify(url);
            if (identifier == null)
            {
                return;
            }
            var scripts = ScriptDictionary.GetOrAdd(identifier, key => new ConcurrentDictionary<string, string>());
            var stored = Find(url);
            stored.FullUrls.Add(url.Trim());
            var parsed = new DtcWebScript(script ?? string.Empty);
            stored.NoAutoLogon = parsed.NoAutoLogon;
            stored.TimeoutInSeconds = parsed.TimeOutInSeconds;
            scripts[userName ?? string.Empty] = script;
        }

        /// <summary>
        /// Lets the site's script be handed out again straight away, as for a login the user launches.
        /// </summary>
        public void RemoveScriptHistoryEntry(string url)
        {
            var identifier = Identify(url);
            if (identifier != null)
            {
                _history.TryRemove(identifier, out _);
            }
        }

        /// <summary>
        /// Makes the account the one whose script a site gets, when the user has several there.
        /// </summary>
        public void SetPreferredAccount(string url, string userName)
        {
            var stored = Find(url);
            if (stored != null)
            {
                stored.PreferredUsername = userName;
            }
        }

        /// <summary>
        /// The script for a page the browser has loaded, or null when it has none or had it too
        /// recently.
        /// </summary>
        public string GetScript(string url)
        {
            var stored = Find(url);
            if (stored == null || stored.NoAutoLogon || !ScriptDictionary.TryGetValue(stored, out var scripts) || scripts.IsEmpty)
            {
                return null;
            }
            var window = stored.TimeoutInSeconds > 0 ? TimeSpan.FromSeconds(stored.TimeoutInSeconds) : DefaultReplayWindow;
            var now = DateTime.Now;
            if (_history.TryGetValue(stored, out var lastRun) && now - lastRun < window)
            {
                log.Debug($"Script for {stored.BaseUrl} ran at {lastRun}; not replayed");
                return null;
            }
            _history[stored] = now;
            if (stored.PreferredUsername != null && scripts.TryGetValue(stored.PreferredUsername, out var preferred))
            {
                return preferred;
            }
            return scripts.OrderBy(s => s.Key).First().Value;
        }

        /// <summary>
        /// A browser request for a desktop action: .../AddMyLogin?url=&lt;encoded page address&gt; asks an
        /// administrator's client for a new web template for that page.
        /// </summary>
        public void RunDesktopScript(string url)
        {
            if (!Uri.TryCreate(url, UriKind.Absolute, out var uri) || !uri.AbsolutePath.EndsWith("/AddMyLogin", StringComparison.OrdinalIgnoreCase))
            {
                return;
            }
            var page = HttpUtility.ParseQueryString(uri.Query)["url"];
            var adminForm = SystemListener.AdminForm;
            if (string.IsNullOrEmpty(page) || adminForm == null)
            {
                log.Info($"AddMyLogin request for {page} not taken: no administration form");
                return;
            }
            adminForm.BeginInvoke(new Action(() => adminForm.DoWebTemplateFromUserRequest(page)));
        }

        /// <summary>
        /// Hands a page address from the browser to the web template being created for it.
        /// </summary>
        public void UrlReceivedFromTrainer(string url)
        {
            WebTemplateAdded?.Invoke(this, new WebTemplateAddedEventArgs { Url = url, Script = string.Empty });
        }
    }
}
