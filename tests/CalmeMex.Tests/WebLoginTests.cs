/*
 * Tests the web login side in two parts. First, WebScriptService's script store is checked on its
 * own. Then the SignalR messaging hub, which a started client serves on BhoSignalrServer.Port, is
 * reached through a real HubConnection. The hub tests log on and open the vault before calling hub
 * methods, then wait on a callback, the administration form or the negotiate endpoint.
 */
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using System.Windows.Forms;
using CalmeMex.Desktop.Client;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Client.Controls.Util;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.Support;
using CalmeMex.Desktop.Client.WebScriptStore;
using Microsoft.AspNet.SignalR.Client;
using Xunit;

namespace CalmeMex.Tests
{
    public class WebScriptStoreTests
    {
        /// <summary>
        /// Shares its host and port with the second address added below, so both scripts fall under
        /// one site entry.
        /// </summary>
        private const string Login = "http://localhost:1/login.html";

        [Fact]
        public void KeepsScriptsBySiteWithThePreferredAccountAndAReplayWindow()
        {
            var store = new WebScriptService();
            store.AddToScriptDictionary(Login, "{SetField #u}bob{End}", "bob");
            store.AddToScriptDictionary("http://localhost:1/mail.html?x=1", "{SetField #u}alice{End}", "alice");

            // The two additions for one host collapse into a single entry that holds the later
            // account's script, and any page on that host returns it. A second request for that
            // site right afterwards returns null, and so does a different host.
            Assert.Single(store.ScriptDictionary);
            Assert.Equal("{SetField #u}alice{End}", store.GetScript("http://localhost:1/any"));
            Assert.Null(store.GetScript(Login));
            Assert.Null(store.GetScript("http://elsewhere.test/login.html"));

            // Once the history entry is cleared, preferring bob hands out bob's script for the
            // same site, so SetPreferredAccount decides which account's script is served.
            store.RemoveScriptHistoryEntry(Login);
            store.SetPreferredAccount(Login, "bob");
            Assert.Equal("{SetField #u}bob{End}", store.GetScript(Login));
        }

        [Fact]
        public void HandsOutNoScriptThatSaysNoAutoLogonAndIgnoresPagesWithoutAnAddress()
        {
            var store = new WebScriptService();
            store.AddToScriptDictionary(Login, "{NoAutoLogon}{End}", "bob");
            store.AddToScriptDictionary("", "{SetField #u}alice{End}", "alice");
            store.AddToScriptDictionary("not a url", "{SetField #u}alice{End}", "alice");

            // The {NoAutoLogon} script is the one entry kept, yet GetScript never hands it out. An
            // empty or malformed address adds no entry.
            Assert.Single(store.ScriptDictionary);
            Assert.Null(store.GetScript(Login));
        }
    }

    [Collection("Service")]
    public class MessagingHubTests
    {
        /// <summary>
        /// The proxy is created before Start so that the hub is part of the connection, as the
        /// SignalR client requires. Wait blocks until the connection is up.
        /// </summary>
        private static IHubProxy Connect(HubConnection connection)
        {
            var hub = connection.CreateHubProxy("messagingHub");
            connection.Start().Wait();
            return hub;
        }

        [Fact]
        public void TryGetScriptAnswersTheCallerWithTheCredentialsFilledIn()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                var connection = new HubConnection($"http://localhost:{BhoSignalrServer.Port}/signalr", useDefaultUrl: false);
                client.LogOn("alice", "alice-pass-2026");
                client.Vault();
                var hub = Connect(connection);
                var received = new TaskCompletionSource<string>();
                // Subscribed before the invoke, so the RunScript callback can't be missed.
                // TrySetResult ignores any repeated call.
                hub.On<string>("RunScript", script => received.TrySetResult(script));

                // The hub answers by calling RunScript on the caller rather than by returning a
                // value. The expected script carries the user's stored web credentials as field
                // values.
                hub.Invoke("TryGetScript", "http://localhost:42100/site/login.html").Wait();

                Assert.True(received.Task.Wait(5000));
                Assert.Equal("{SetField #username}alice{End}{SetField password}web-secret{End}{DoClick .login}{End}", received.Task.Result);
                // The hub's static Connections map must now hold this connection's id.
                Assert.Contains(connection.ConnectionId, MessagingHub.Connections.Keys);
            }
        }

        [Fact]
        public void AnAddMyLoginRequestOpensANewWebTemplateForAnAdministrator()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                var connection = new HubConnection($"http://localhost:{BhoSignalrServer.Port}/signalr", useDefaultUrl: false);
                client.LogOn("admin", "admin-pass-2026");
                client.Vault();
                var admin = TestPrograms.WaitFor(() => SystemListener.AdminForm, f => f != null);
                var hub = Connect(connection);

                // An AddMyLogin address with an encoded url parameter must open a new web template
                // in the administration editor. The template must have type id 101, the decoded
                // address as its arguments and a name matching the host.
                hub.Invoke("RunDesktopScript", "http://localhost:42100/AddMyLogin?url=http%3A%2F%2Fexample.test%2Flogin").Wait();

                // Polls until an editor is shown and its template's arguments are filled, since
                // both arrive asynchronously.
                var editor = TestPrograms.WaitFor(() => admin.Controls.Find("EditorContainer", true).OfType<EditorContainer>().FirstOrDefault()?.Editor as ApplicationTemplateEditor,
                    e => e != null && !string.IsNullOrEmpty(e.Template.CommandLineArgs));
                Assert.Equal(101, editor.Template.TemplateTypeId);
                Assert.Equal("http://example.test/login", editor.Template.CommandLineArgs);
                Assert.Equal("Example", editor.Template.ApplicationName);
            }
        }

        [Fact]
        public void ExitingFromTheTrayMenuAsksFirstAndThenStopsTheHub()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                client.LogOn("alice", "alice-pass-2026");
                client.Vault();
                var exit = ClientFixture.Field<ToolStripMenuItem>(client.Main, "exitDesktopClientToolStripMenuItem");
                var negotiate = $"http://localhost:{BhoSignalrServer.Port}/signalr/negotiate";

                // No leaves the main form alive, and the negotiate endpoint still answers with a
                // ConnectionId. Yes disposes the form, after which WebClient throws WebException
                // at the same endpoint.
                client.Answer("No");
                exit.PerformClick();
                Assert.False(client.Main.IsDisposed);
                Assert.Contains("ConnectionId", new WebClient().DownloadString(negotiate));

                client.Answer("Yes");
                exit.PerformClick();
                Assert.True(client.Main.IsDisposed);
                Assert.Throws<WebException>(() => new WebClient().DownloadString(negotiate));
            }
        }
    }
}
