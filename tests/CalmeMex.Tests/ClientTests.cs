using System.Linq;
using System.Windows.Forms;
using CalmeMex.Desktop.Client;
using CalmeMex.Desktop.Client.Handlers;
using Xunit;

namespace CalmeMex.Tests
{
    [Collection("Service")]
    public class ClientStartTests
    {
        [Fact]
        public void AManualLogonOpensTheVaultWithTheUsersTiles()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                client.LogOn("alice", "alice-pass-2026");

                var tiles = client.Vault().Bookmarks.Select(b => b.Title).ToList();

                Assert.Equal(5, tiles.Count);
                Assert.Contains("Example Web Login", tiles);
                Assert.Null(SystemListener.AdminForm);
                Assert.Null(client.Child<LoginForm>());
                Assert.Equal("Alice Smith", client.Main.UserContext.LoginResult.User.Name);
            }
        }

        [Fact]
        public void AWrongOrMissingPasswordStaysOnTheLoginForm()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                client.LogOn("alice", "");
                var login = client.WaitForChild<LoginForm>();
                var message = ClientFixture.Find<Label>(login, "labelMessage");
                Assert.Equal("Please enter your user name and password.", message.Text);

                client.LogOn("alice", "wrong");
                TestPrograms.WaitFor(() => message.Text, t => t.Contains("not correct"));

                Assert.Equal("The user name or password is not correct.", message.Text);
                Assert.Same(login, client.Child<LoginForm>());
                Assert.Null(SystemListener.VaultForm);
            }
        }

        [Fact]
        public void AnAdministratorAlsoGetsTheAdministration()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                client.LogOn("admin", "admin-pass-2026");
                client.Vault();

                Assert.True(client.Main.UserIsAdmin);
                Assert.NotNull(TestPrograms.WaitFor(() => SystemListener.AdminForm, f => f != null));
            }
        }

        [Fact]
        public void LogoutReturnsToTheLoginForm()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                client.LogOn("alice", "alice-pass-2026");
                client.Vault();

                client.Main.LogoutUserAsync();

                Assert.NotNull(client.WaitForChild<LoginForm>());
                Assert.Null(SystemListener.VaultForm);
            }
        }

        [Fact]
        public void UnlockingTakesOnlyThePassPhrase()
        {
            using (var client = new ClientFixture())
            {
                client.Start();
                client.LogOn("alice", "alice-pass-2026");
                client.Vault();
                using (var unlock = new UnlockDtc())
                {
                    unlock.Show();
                    var passPhrase = ClientFixture.Find<TextBox>(unlock, "textBoxPassPhrase");
                    var button = ClientFixture.Find<Button>(unlock, "buttonUnlock");
                    passPhrase.Text = "alice-pass-2026";
                    button.PerformClick();
                    Assert.Equal(DialogResult.None, unlock.DialogResult);
                    Assert.Equal("That is not your pass phrase.", ClientFixture.Find<Label>(unlock, "labelMessage").Text);

                    passPhrase.Text = "alice pass phrase";
                    button.PerformClick();
                    Assert.Equal(DialogResult.OK, unlock.DialogResult);
                }
            }
        }

        [Fact]
        public void AnOfflineStartShowsTheCachedVaultReadOnly()
        {
            using (var server = new ServerFixture())
            {
                using (var online = new ClientFixture(server))
                {
                    online.Start();
                    online.LogOn("alice", "alice-pass-2026");
                    online.Vault();
                }
                server.Stop();
                using (var offline = new ClientFixture(server))
                {
                    offline.Start();
                    offline.LogOn("alice", "alice-pass-2026");

                    Assert.Equal(5, offline.Vault().Bookmarks.Count());
                    Assert.False(offline.Main.HasWebConnectivity);
                    Assert.True(offline.Main.BookmarkService.UserDataCache.IsReadOnly);
                    Assert.True(SystemListener.VaultForm.EditorsAreReadOnly);
                    Assert.False(ClientFixture.Field<ToolStripItem>(SystemListener.VaultForm, "toolStripButtonAddBookmark").Enabled);
                    server.Start();
                }
            }
        }
    }
}
