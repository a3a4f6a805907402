/*
 * Drives the desktop client end to end through ClientFixture, which starts the main window against
 * a ServerFixture. Each test logs on through the login form and then checks the vault tiles, the
 * admin form, the settings, the status bar or dialog results. Tests whose state has to outlast one
 * client, such as a kept lock, logins stored with the legacy encryption or an offline cache, share
 * one ServerFixture between two ClientFixture instances. The first client is disposed before the
 * second one starts. Answers and WhenShown handlers are queued before the call that shows their
 * dialog, because those dialogs run their own modal loops.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using CalmeMex.Desktop.Client;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Client.Support;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.Enumerations;
using Syncfusion.Windows.Forms.Tools;
using Xunit;

namespace CalmeMex.Tests
{
    /// <summary>
    /// All these tests sit in the xunit collection named Service. Together with the disabled
    /// parallelization, this keeps them from overlapping on the client's static state.
    /// </summary>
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

                // The five tiles are the logins the server holds for this user.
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
                // The message is asserted right after the click with no wait, so the empty
                // password is refused during the click itself. The wrong password below needs
                // WaitFor because its refusal comes back from the server.
                Assert.Equal("Please enter your user name and password.", message.Text);

                client.LogOn("alice", "wrong");
                TestPrograms.WaitFor(() => message.Text, t => t.Contains("not correct"));

                Assert.Equal("The user name or password is not correct.", message.Text);
                // The same LoginForm instance stays open, so a failed logon does not rebuild the
                // page.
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

                // The logout is not awaited here; WaitForChild polls until the login form comes
                // back.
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
                // The dialog is shown without a modal loop, so the test can set its fields and
                // read DialogResult directly after each click.
                using (var unlock = new UnlockDtc())
                {
                    unlock.Show();
                    var passPhrase = ClientFixture.Find<TextBox>(unlock, "textBoxPassPhrase");
                    var button = ClientFixture.Find<Button>(unlock, "buttonUnlock");
                    passPhrase.Text = "alice-pass-2026";
                    button.PerformClick();
                    // The logon password is refused and leaves DialogResult at None, which keeps
                    // the dialog open. Only the separate pass phrase below sets OK.
                    Assert.Equal(DialogResult.None, unlock.DialogResult);
                    Assert.Equal("That is not your pass phrase.", ClientFixture.Find<Label>(unlock, "labelMessage").Text);

                    passPhrase.Text = "alice pass phrase";
                    button.PerformClick();
                    Assert.Equal(DialogResult.OK, unlock.DialogResult);
                }
            }
        }

        [Fact]
        public void ALockKeptFromTheLastRunTakesOnlyThePassPhraseOfItsUser()
        {
            using (var server = new ServerFixture())
            {
                using (var locked = new ClientFixture(server))
                {
                    locked.Start();
                    locked.LogOn("alice", "alice-pass-2026");
                    locked.Vault();
                    // Queued before LockApplication so that the unlock dialog it opens is answered
                    // and closed from inside its modal loop.
                    locked.WhenShown<UnlockDtc>(dialog => dialog.DialogResult = DialogResult.OK);
                    locked.Main.LockApplication();
                }
                // As if the client had ended while locked.
                Settings.Default.AppIsLocked = true;
                // Saving lets the next fixture, made with restart: true, read the lock back
                // through Settings.Reload instead of resetting it.
                Settings.Default.Save();
                using (var client = new ClientFixture(server, restart: true))
                {
                    string refusal = null;
                    var result = DialogResult.None;
                    // The handler records the refusal text and the result in locals and checks
                    // them after Start. It then forces OK, so the dialog closes even when a check
                    // would fail, and the test reports the failure instead of waiting.
                    client.WhenShown<UnlockDtc>(dialog =>
                    {
                        var passPhrase = ClientFixture.Find<TextBox>(dialog, "textBoxPassPhrase");
                        var button = ClientFixture.Find<Button>(dialog, "buttonUnlock");
                        passPhrase.Text = "alice-pass-2026";
                        button.PerformClick();
                        refusal = ClientFixture.Find<Label>(dialog, "labelMessage").Text;
                        passPhrase.Text = "alice pass phrase";
                        button.PerformClick();
                        result = dialog.DialogResult;
                        dialog.DialogResult = DialogResult.OK;
                    });
                    client.Start();
                    client.LogOn("alice", "alice-pass-2026");
                    client.Vault();

                    Assert.Equal("That is not your pass phrase.", refusal);
                    Assert.Equal(DialogResult.OK, result);
                    Assert.False(Settings.Default.AppIsLocked);
                }
            }
        }

        [Fact]
        public void ATrayLogonAsksForAKeptLockOnTheUiThreadAndARestoreShowsTheVaultAsLoaded()
        {
            using (var server = new ServerFixture())
            {
                // The change marks the account's first workgroup to start its desktop programs at
                // logon, which is what produces the two OK answers below.
                server.TrustDomainAccountOfAlice(data => data["Workgroups"][0]["AutoLaunchDesktopApps"] = true);
                using (var client = new ClientFixture(server))
                {
                    // These settings are set after the fixture has reset the settings and before
                    // Start, which reads them.
                    Settings.Default.StartupType = AppStartup.AutoLogonSystemTray;
                    Settings.Default.AppIsLocked = true;
                    Thread unlockedOn = null;
                    // The Sales workgroup starts its two programs at logon.
                    client.Answer("OK");
                    client.Answer("OK");
                    client.WhenShown<UnlockDtc>(dialog =>
                    {
                        unlockedOn = Thread.CurrentThread;
                        dialog.DialogResult = DialogResult.OK;
                    });
                    client.Start();
                    // Waits until all three queued answers have been used: the two program
                    // messages and the unlock.
                    TestPrograms.WaitFor(() => client.Answered, answered => answered);

                    Assert.True(client.Answered);
                    // Starting the program again brings the running one to the front, twice, and
                    // starts no program of the workgroup again.
                    client.Answer("OK", string.Empty);
                    // The message carries the helper's WM_SHOW_THIS_APP id. It is passed straight
                    // to the protected WndProc through reflection, so no second process is
                    // started.
                    var show = Message.Create(client.Main.Handle, ClientFixture.Field<SingleAppRunHelper>(client.Main, "_singleAppRunHelper").WM_SHOW_THIS_APP, IntPtr.Zero, IntPtr.Zero);
                    for (var i = 0; i < 2; i++)
                    {
                        typeof(Control).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(client.Main, new object[] { show });
                        // Waits briefly each time for the answer with the empty caption to be
                        // used. It is expected to stay unused, as the Assert.False below checks.
                        TestPrograms.WaitFor(() => client.Answered, answered => answered, 1000);
                    }
                    var list = client.Vault();

                    Assert.False(client.Answered);
                    // The unlock handler ran on the test's thread, which owns the client's
                    // windows.
                    Assert.Same(Thread.CurrentThread, unlockedOn);
                    Assert.False(Settings.Default.AppIsLocked);
                    // Logins that reach a list made but not yet shown, as in a vault opened while
                    // the main window is hidden, are not covered by its loading message.
                    using (var form = new Form())
                    {
                        var early = new BookmarkList { MainForm = client.Main };
                        form.Controls.Add(early);
                        // Reading Handle creates the form's window, and the list's with it, before
                        // Bookmarks is set and before the form is shown.
                        Assert.NotEqual(IntPtr.Zero, form.Handle);
                        early.Bookmarks = list.Bookmarks;
                        form.Show();
                        Assert.False(ClientFixture.Find<Label>(early, "labelLoading").Visible);
                    }
                }
            }
        }

        [Fact]
        public void ALogonUpgradesLoginsStoredWithTheLegacyEncryption()
        {
            using (var server = new ServerFixture())
            {
                var alice = new UserPasswordLogonProvider("alice", "alice-pass-2026");
                // The service's calls run off this thread, which the client's forms own.
                Task.Run(async () =>
                {
                    // LogonAsync and LoadAsync are awaited inside Task.Run so that their
                    // continuations do not need the test thread, which Wait blocks.
                    var service = await server.LoadAsync((await server.LogonAsync(alice)).UserContext);
                    // The static switch makes SetEncryptedBookmarkKey store each key the legacy
                    // way. IsModified makes the save write every bookmark back.
                    BookmarkEncryptionHelper.EncryptUsing = BookmarkEncryptionType.Legacy;
                    foreach (var bookmark in service.AllBookmarks)
                    {
                        bookmark.EncryptionHelper.SetEncryptedBookmarkKey(bookmark.BookmarkKey);
                        bookmark.IsModified = true;
                    }
                    Assert.True((await service.SaveBookmarkDataAsync()).Successful);
                    // A new logon now reports that the user's data needs the upgrade, which is the
                    // state the client is expected to act on.
                    Assert.True((await server.LogonAsync(alice)).UserContext.EncryptionUpgradeRequired);
                }).Wait();

                using (var client = new ClientFixture(server))
                {
                    client.Start();
                    client.LogOn("alice", "alice-pass-2026");
                    // The password still reads correctly after the client loads the legacy data.
                    // The status text then shows that the client saved the upgraded data.
                    Assert.Equal("web-secret", client.Vault().Bookmarks.Single(b => b.Title == "Example Web Login").Password);
                    var status = ClientFixture.Field<StatusBarAdvPanel>(client.Main, "statusBarAdvPanelFeedback");
                    Assert.Equal("Save Successful", TestPrograms.WaitFor(() => status.Text, text => text == "Save Successful"));
                }

                // After the client is disposed, a fresh logon no longer asks for the upgrade, and
                // the stored password still reads back the same.
                var logon = Task.Run(() => server.LogonAsync(alice)).Result;
                Assert.False(logon.UserContext.EncryptionUpgradeRequired);
                Assert.Equal("web-secret", Task.Run(() => server.LoadAsync(logon.UserContext)).Result.AllBookmarks.Single(b => b.Title == "Example Web Login").Password);
            }
        }

        [Fact]
        public void AnOfflineStartShowsTheCachedVaultReadOnlyUntilAnOnlineLogon()
        {
            using (var server = new ServerFixture())
            {
                using (var online = new ClientFixture(server))
                {
                    online.Start();
                    online.LogOn("alice", "alice-pass-2026");
                    online.Vault();
                }
                // The online run above leaves a cached copy of the vault, which is all the offline
                // client can load once the server is stopped.
                server.Stop();
                using (var offline = new ClientFixture(server))
                {
                    offline.Start();
                    offline.LogOn("alice", "alice-pass-2026");

                    Assert.Equal(5, offline.Vault().Bookmarks.Count());
                    Assert.False(offline.Main.HasWebConnectivity);
                    Assert.True(offline.Main.BookmarkService.UserDataCache.IsReadOnly);
                    // With no connection, the cache, the vault editors and the add button all stay
                    // read-only.
                    Assert.True(SystemListener.VaultForm.EditorsAreReadOnly);
                    var add = ClientFixture.Field<ToolStripItem>(SystemListener.VaultForm, "toolStripButtonAddBookmark");
                    Assert.False(add.Enabled);

                    // Back online, the monitor opens the login page again, in front of the vault,
                    // from the thread that owns the windows.
                    Control.CheckForIllegalCrossThreadCalls = true;
                    server.Start();
                    // This logon goes through the login page that the monitor reopened once the
                    // server came back.
                    offline.LogOn("alice", "alice-pass-2026");
                    // The add button is re-enabled asynchronously after the online logon, so the
                    // test polls it.
                    Assert.True(TestPrograms.WaitFor(() => add.Enabled, enabled => enabled));
                    Assert.True(offline.Main.HasWebConnectivity);
                    Assert.False(SystemListener.VaultForm.EditorsAreReadOnly);
                }
            }
        }
    }
}
