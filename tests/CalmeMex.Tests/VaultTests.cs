/*
 * Drives the desktop client's vault and administration forms end to end through ClientFixture and
 * ServerFixture, by pressing buttons, setting fields and invoking private handlers, then checks
 * both what the forms show and what the server writes to its data file. Dialog handling is
 * scripted before the click that opens the dialog, using WhenShown for forms and Answer for
 * prompts, and most tests assert client.Answered afterwards. Several tests open a second client
 * with restart: true on the same server to check that changes came back after a reload. Saves
 * reach the data file asynchronously, so file checks poll through TestPrograms.WaitFor instead of
 * reading once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Desktop.Client;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Client.Controls.Util;
using CalmeMex.Desktop.Client.Controls.Workflow;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Windows.Controls;
using ComponentOwl.BetterListView;
using Newtonsoft.Json.Linq;
using Xunit;

namespace CalmeMex.Tests
{
    /// <summary>
    /// The vault's and the administration's jobs, driven through the client's own forms.
    /// </summary>
    [Collection("Service")]
    public class VaultTests
    {
        /// <summary>
        /// Fires the button's Click handler through PerformClick, after ClientFixture.Find has
        /// located the button by its control name.
        /// </summary>
        private static void Press(Control form, string button)
        {
            ClientFixture.Find<Button>(form, button).PerformClick();
        }

        /// <summary>
        /// Single throws unless exactly one template carries that application name, so a missing or
        /// duplicated name fails the test here instead of selecting the wrong entry.
        /// </summary>
        private static void Pick(ApplicationTemplatePicker picker, string application)
        {
            picker.SelectedTemplate = picker.Templates.Single(t => t.ApplicationName == application);
            Press(picker, "simpleButtonSelect");
        }

        /// <summary>
        /// Parses the data file afresh on each call, so polling it inside WaitFor sees each save as
        /// it lands.
        /// </summary>
        private static JToken Stored(ServerFixture server)
        {
            return JObject.Parse(File.ReadAllText(server.DataFile));
        }

        /// <summary>
        /// Goes from Users to the entry whose UserName equals user, then projects its Bookmarks to
        /// their Title strings. ToList takes a snapshot, so later writes to the file don't change a
        /// list already returned. A missing or duplicated user makes Single throw.
        /// </summary>
        private static IEnumerable<string> StoredTitles(ServerFixture server, string user)
        {
            return Stored(server)["Users"].Single(u => (string)u["UserName"] == user)["Bookmarks"].Select(b => (string)b["Title"]).ToList();
        }

        /// <summary>
        /// Starts the client, logs on with the user name plus a fixed suffix as the password, and
        /// returns the vault's bookmark list.
        /// </summary>
        private static BookmarkList LogOn(ClientFixture client, string user)
        {
            client.Start();
            client.LogOn(user, user + "-pass-2026");
            return client.Vault();
        }

        /// <summary>
        /// Assigns and returns in one step: the bookmark with exactly that title becomes the list's
        /// selection, which the Edit and delete actions then work on.
        /// </summary>
        private static DesktopBookmark Select(BookmarkList list, string title)
        {
            return list.SelectedBookmark = list.Bookmarks.Single(b => b.Title == title);
        }

        [Fact]
        public void AddingALoginThroughThePickerStoresItAndCancellingDropsIt()
        {
            using (var server = new ServerFixture())
            {
                // Filled in by the dialog callbacks, which run during the clicks below, and
                // asserted only after those clicks return.
                string[] offered = null;
                string userName = null, password = null;
                using (var client = new ClientFixture(server))
                {
                    var list = LogOn(client, "alice");
                    var add = ClientFixture.Field<ToolStripItem>(SystemListener.VaultForm, "toolStripButtonAddBookmark");
                    // Queued before the first click: the picker records the names it offers and
                    // then chooses Corporate Mail. The web dialog that follows records the user
                    // name and password it opens with, then gives the login a new title and saves
                    // it.
                    client.WhenShown<ApplicationTemplatePicker>(picker =>
                    {
                        offered = ClientFixture.Find<BetterListView>(picker, "betterListView").Items.Select(i => i.Text).ToArray();
                        Pick(picker, "Corporate Mail");
                    });
                    client.WhenShown<BasicWebBookmarkDialog>(dialog =>
                    {
                        userName = ClientFixture.Find<TextBox>(dialog, "textBoxUserName").Text;
                        password = ClientFixture.Find<TextBoxSecure>(dialog, "textBoxPassword").Text;
                        ClientFixture.Find<TextBox>(dialog, "textBoxTitle").Text = "Mail for Alice";
                        Press(dialog, "simpleButtonSave");
                    });
                    add.PerformClick();
                    // The second round picks Timesheets and then cancels. The assertion below
                    // still expects exactly one Timesheets bookmark, so cancelling must add
                    // nothing.
                    client.WhenShown<ApplicationTemplatePicker>(picker => Pick(picker, "Timesheets"));
                    client.WhenShown<BasicWebBookmarkDialog>(dialog => Press(dialog, "simpleButtonCancel"));
                    add.PerformClick();

                    Assert.True(client.Answered);
                    Assert.Equal("Request New Application", offered.Last());
                    Assert.Equal(new[] { "alice.corp", "Corp-Pass1" }, new[] { userName, password });
                    Assert.Single(list.Bookmarks, b => b.Title == "Timesheets");
                    // Polls until the newly saved title reaches the data file, because the save
                    // completes asynchronously.
                    TestPrograms.WaitFor(() => StoredTitles(server, "alice"), titles => titles.Contains("Mail for Alice"));
                }
                // Read after the client is disposed: the added login's password must not appear
                // anywhere in the raw file text.
                Assert.DoesNotContain("Corp-Pass1", File.ReadAllText(server.DataFile));
                // Exact order: the existing entries come first and the new login last, and the
                // cancelled Timesheets round stored nothing.
                Assert.Equal(new[] { "Login App", "Example Web Login", "Office Safe Combination", "Corporate Mail", "Timesheets", "Mail for Alice" }, StoredTitles(server, "alice"));
                // A restarted client on the same server must still read back the password that the
                // file doesn't show in plain text.
                using (var restarted = new ClientFixture(server, restart: true))
                {
                    var added = LogOn(restarted, "alice").Bookmarks.Single(b => b.Title == "Mail for Alice");
                    Assert.Equal("Corp-Pass1", added.Password);
                }
            }
        }

        [Fact]
        public void AGroupedPasswordChangeAsksOnAPolicyBreachAndReachesTheWholeGroup()
        {
            using (var server = new ServerFixture())
            {
                // Corporate Mail and Timesheets are checked together further down, so one password
                // change must reach both of them.
                string unchanged = null, regenerated = null, generated = null, copied = null;
                using (var client = new ClientFixture(server))
                {
                    var list = LogOn(client, "alice");
                    Select(list, "Corporate Mail");
                    // These handlers are queued in the order the windows are expected after the
                    // single Edit click at the end: dialog, generator, a No to the policy prompt,
                    // then the dialog again with its password unchanged.
                    client.WhenShown<BasicWebBookmarkDialog>(dialog => Press(dialog, "buttonChangePassword"));
                    client.WhenShown<PasswordGeneratorForm>(generator =>
                    {
                        // The assertions treat a cap of 6 as breaching the policy. Answering No to
                        // that prompt must keep Corp-Pass1.
                        generator.PasswordPolicy.MaximumNumberCharacters = 6;
                        Press(generator, "simpleButtonUsePwd");
                    });
                    client.Answer("No", "Password Does Not Meet Policy");
                    client.WhenShown<BasicWebBookmarkDialog>(dialog =>
                    {
                        unchanged = ClientFixture.Find<TextBoxSecure>(dialog, "textBoxPassword").Text;
                        Press(dialog, "buttonChangePassword");
                    });
                    client.WhenShown<PasswordGeneratorForm>(generator =>
                    {
                        // GeneratedPassword is read once before and once after RequireSpecial is
                        // turned on. The two values must differ, which shows that changing the
                        // policy produces a fresh password.
                        generator.PasswordPolicy.MaximumNumberCharacters = 12;
                        regenerated = generator.GeneratedPassword;
                        generator.PasswordPolicy.RequireSpecial = true;
                        generated = generator.GeneratedPassword;
                        Press(generator, "simpleButtonClipboard");
                        // The clipboard must hold exactly the password generated last, the one
                        // that Use then applies.
                        copied = Clipboard.GetText();
                        Press(generator, "simpleButtonUsePwd");
                    });
                    // Yes confirms the change and OK dismisses the confirmation that follows. The
                    // second argument of each Answer call is the prompt title it is expected to
                    // match.
                    client.Answer("Yes", "Confirm Password Change");
                    client.Answer("OK", "Update Confirmed");
                    client.WhenShown<BasicWebBookmarkDialog>(dialog => Press(dialog, "simpleButtonSave"));
                    ClientFixture.Field<ToolStripItem>(SystemListener.VaultForm, "toolStripButtonEdit").PerformClick();

                    Assert.True(client.Answered);
                    Assert.Equal("Corp-Pass1", unchanged);
                    Assert.NotEqual(regenerated, generated);
                    Assert.Equal(generated, copied);
                    // Both group members end up with the same generated password, compared in list
                    // order.
                    Assert.Equal(new[] { generated, generated }, list.Bookmarks.Where(b => b.Title == "Corporate Mail" || b.Title == "Timesheets").Select(b => b.Password));
                    // Waits until the cache's IsDisabled flag clears, so the client is not
                    // disposed before the restart below reads the server.
                    TestPrograms.WaitFor(() => client.Main.BookmarkService.UserDataCache.IsDisabled, disabled => !disabled);
                }
                using (var restarted = new ClientFixture(server, restart: true))
                {
                    Assert.Equal(generated, LogOn(restarted, "alice").Bookmarks.Single(b => b.Title == "Timesheets").Password);
                }
            }
        }

        [Fact]
        public void DeletingALoginAsksAndRemovesItFromTheVaultAndTheServer()
        {
            // Without its own ServerFixture, the test reads the data file through client.Server.
            using (var client = new ClientFixture())
            {
                var list = LogOn(client, "alice");
                Select(list, "Example Web Login");
                var delete = ClientFixture.Field<ToolStripItem>(list, "deleteLoginToolStripMenuItem");

                // Answering No must keep the entry. The same menu item then runs again, this time
                // answered with Yes.
                client.Answer("No");
                delete.PerformClick();
                Assert.Contains("Example Web Login", list.Bookmarks.Select(b => b.Title));

                client.Answer("Yes");
                delete.PerformClick();
                // Deletion reaches the server asynchronously, so this polls until the title has
                // left the stored list.
                TestPrograms.WaitFor(() => StoredTitles(client.Server, "alice"), titles => !titles.Contains("Example Web Login"));

                Assert.DoesNotContain("Example Web Login", list.Bookmarks.Select(b => b.Title));
                Assert.DoesNotContain("Example Web Login", StoredTitles(client.Server, "alice"));
            }
        }

        [Fact]
        public void AVaultEntryOpensReadOnlyInsteadOfLaunching()
        {
            using (var client = new ClientFixture())
            {
                var list = LogOn(client, "alice");
                // The selection stays on Login App while the left click goes to the vault entry,
                // so the dialog shown must follow the clicked bookmark.
                Select(list, "Login App");
                var entry = list.Bookmarks.Single(b => b.Title == "Office Safe Combination");
                string title = null;
                bool? saveShown = null, passwordReadOnly = null;
                client.WhenShown<DesktopBookmarkDialog>(dialog =>
                {
                    title = dialog.Text;
                    saveShown = ClientFixture.Find<Button>(dialog, "simpleButtonSave").Visible;
                    passwordReadOnly = ClientFixture.Find<TextBoxSecure>(dialog, "textBoxPassword").TextBox.ReadOnly;
                    Press(dialog, "simpleButtonCancel");
                });

                // Reads the list's BookmarkLeftClick delegate through ClientFixture.Field and
                // invokes it with the entry, as a left click would. For this entry, a view-only
                // dialog must open instead of a program launch.
                ClientFixture.Field<EventHandler<DesktopBookmark>>(list, "BookmarkLeftClick")(list, entry);

                Assert.Equal("Viewing a Vault Entry", title);
                Assert.False(saveShown);
                Assert.True(passwordReadOnly);
            }
        }

        [Fact]
        public void ATemplateRequestOffersAnExistingTemplateOrReachesTheAdministrators()
        {
            using (var server = new ServerFixture())
            {
                string emptyName = null, offeredTitle = null;
                using (var client = new ClientFixture(server))
                {
                    LogOn(client, "alice");
                    var add = ClientFixture.Field<ToolStripItem>(SystemListener.VaultForm, "toolStripButtonAddBookmark");
                    // Pressing Request with no name must show the message captured in emptyName. A
                    // lower-case "timesheets" then matches the existing Timesheets template.
                    client.WhenShown<ApplicationTemplatePicker>(picker => Press(picker, "simpleButtonRequestNew"));
                    client.WhenShown<NewTemplateRequest>(request =>
                    {
                        Press(request, "buttonRequest");
                        emptyName = ClientFixture.Find<Label>(request, "labelMessage").Text;
                        ClientFixture.Find<TextBox>(request, "textBoxName").Text = "timesheets";
                        Press(request, "buttonRequest");
                    });
                    // Yes accepts the offer of the existing template. This opens the web dialog
                    // titled after that template, and the dialog is then cancelled.
                    client.Answer("Yes");
                    client.WhenShown<BasicWebBookmarkDialog>(dialog =>
                    {
                        offeredTitle = ClientFixture.Find<TextBox>(dialog, "textBoxTitle").Text;
                        Press(dialog, "simpleButtonCancel");
                    });
                    add.PerformClick();
                    // Second round: an unknown name with a URL becomes a request for the
                    // administrators, acknowledged with OK, and the picker that shows again is
                    // cancelled.
                    client.WhenShown<ApplicationTemplatePicker>(picker => Press(picker, "simpleButtonRequestNew"));
                    client.WhenShown<NewTemplateRequest>(request =>
                    {
                        ClientFixture.Find<TextBox>(request, "textBoxName").Text = "Payroll";
                        ClientFixture.Find<TextBox>(request, "textBoxUrl").Text = "http://payroll.test/";
                        Press(request, "buttonRequest");
                    });
                    client.Answer("OK");
                    client.WhenShown<ApplicationTemplatePicker>(picker => Press(picker, "simpleButtonCancel"));
                    add.PerformClick();

                    Assert.True(client.Answered);
                    Assert.Equal("Please name the application.", emptyName);
                    Assert.Equal("Timesheets", offeredTitle);
                }
                // A second client on the same server logs on as admin. The request must be its
                // only task, with the name, the URL and the requesting user in the first three
                // columns.
                using (var admin = new ClientFixture(server))
                {
                    LogOn(admin, "admin");
                    var adminForm = TestPrograms.WaitFor(() => SystemListener.AdminForm, f => f != null);
                    ClientFixture.Field<ToolStripItem>(adminForm, "toolStripButtonTasks").PerformClick();
                    // Single fails unless exactly one task list form is open. The using block
                    // disposes that form once Create has been pressed.
                    using (var tasks = Application.OpenForms.OfType<AdminTaskList>().Single())
                    {
                        var rows = ClientFixture.Find<ListView>(tasks, "listViewTasks").Items;
                        // The task rows load asynchronously, so this waits for at least one row.
                        TestPrograms.WaitFor(() => rows.Count, count => count > 0);
                        Assert.Equal(new[] { "Payroll", "http://payroll.test/", "alice" }, rows.Cast<ListViewItem>().Single().SubItems.Cast<ListViewItem.ListViewSubItem>().Take(3).Select(s => s.Text));

                        // Create acts on the selected row, so the row is selected first.
                        rows[0].Selected = true;
                        Press(tasks, "buttonCreate");
                    }
                    // The editor's template is filled asynchronously. The request's URL must land
                    // in CommandLineArgs, with WebLogin as the template type.
                    var editor = (ApplicationTemplateEditor)ClientFixture.Find<EditorContainer>(adminForm, "EditorContainer").Editor;
                    TestPrograms.WaitFor(() => editor.Template.CommandLineArgs, url => url != null);
                    Assert.Equal("http://payroll.test/", editor.Template.CommandLineArgs);
                    Assert.Equal(DesktopApplicationTemplate.WebLogin, editor.Template.TemplateTypeId);
                }
            }
        }
    }

    /// <summary>
    /// Shares the Service collection with VaultTests and MessagingHubTests, so xUnit never runs
    /// these classes in parallel with each other.
    /// </summary>
    [Collection("Service")]
    public class AdministrationTests
    {
        /// <summary>
        /// Logs on as admin, opens the vault, then polls until SystemListener.AdminForm is set.
        /// </summary>
        private static Form OpenAdministration(ClientFixture client)
        {
            client.Start();
            client.LogOn("admin", "admin-pass-2026");
            client.Vault();
            return TestPrograms.WaitFor(() => SystemListener.AdminForm, f => f != null);
        }

        /// <summary>
        /// Reads a list control by its field name, then invokes that control's non-public
        /// ItemLeftClick delegate with the item, standing in for a left click. DynamicInvoke lets
        /// the same helper serve both the template list and the workgroup list.
        /// </summary>
        private static void Open(Form admin, string listName, object item)
        {
            var list = ClientFixture.Field<Control>(admin, listName);
            ((Delegate)list.GetType().GetField("ItemLeftClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(list)).DynamicInvoke(list, item);
        }

        /// <summary>
        /// Controls.Find searches nested children as well. LastOrDefault with the parent check
        /// takes the last container still attached to the form. A null result means no editor is
        /// open, which the tests use to confirm that saving closed the editor.
        /// </summary>
        private static EditorContainer Editor(Form admin)
        {
            return admin.Controls.Find("EditorContainer", true).OfType<EditorContainer>().LastOrDefault(c => c.Parent != null);
        }

        /// <summary>
        /// The item texts of the template navigator's list, taken as a snapshot with ToList.
        /// </summary>
        private static IEnumerable<string> Shown(Form admin)
        {
            return ClientFixture.Find<BetterListView>(ClientFixture.Field<Control>(admin, "applicationTemplateNavigator"), "betterListView").Items.Select(i => i.Text).ToList();
        }

        [Fact]
        public void ADesktopTemplateWithoutAPathIsSavedFlaggedInvalidAndANewOneCancelledIsDropped()
        {
            using (var client = new ClientFixture())
            {
                var admin = OpenAdministration(client);
                var add = ClientFixture.Field<ToolStripItem>(admin, "toolStripButtonAdd");
                // A new template gets only a name. OK answers the prompt raised by Save about the
                // missing path, and the template is still saved, with an (Invalid) prefix.
                add.PerformClick();
                ClientFixture.Find<TextBox>(Editor(admin), "textBoxName").Text = "Payroll";
                client.Answer("OK");
                ClientFixture.Find<Button>(Editor(admin), "buttonSave").PerformClick();

                Assert.True(client.Answered);
                // Null here means the editor closed after saving.
                Assert.Null(Editor(admin));
                Assert.Contains("(Invalid) Payroll", Shown(admin));
                // The flagged name must also reach the raw data file, which happens
                // asynchronously.
                TestPrograms.WaitFor(() => Stored(client.Server), data => data.Contains("(Invalid) Payroll"));

                // A second new template is cancelled, then an existing template is passed to
                // AddTemplate. Exactly seven rows must remain afterwards.
                add.PerformClick();
                ClientFixture.Find<Button>(Editor(admin), "buttonCancel").PerformClick();
                ClientFixture.Field<ApplicationTemplateList>(admin, "applicationTemplateNavigator").AddTemplate(client.Main.AllTemplates.First());
                Assert.Equal(7, Shown(admin).Count());
            }
        }

        /// <summary>
        /// Reads the file as raw text, because these checks only search it for substrings.
        /// </summary>
        private static string Stored(ServerFixture server)
        {
            return File.ReadAllText(server.DataFile);
        }

        [Fact]
        public void SwitchingAwayFromUnsavedChangesAsksFirst()
        {
            using (var client = new ClientFixture())
            {
                var admin = OpenAdministration(client);
                var templates = client.Main.AllTemplates;
                Open(admin, "applicationTemplateNavigator", templates.Single(t => t.ApplicationName == "Login App"));
                // Editing the path leaves Login App with an unsaved change, so moving to another
                // template must prompt first.
                ClientFixture.Find<TextBox>(Editor(admin), "textBoxPath").Text = "/usr/bin/true";

                // No keeps the editor on Login App. The second attempt, answered with Yes, lets
                // the switch happen.
                client.Answer("No");
                Open(admin, "applicationTemplateNavigator", templates.Single(t => t.ApplicationName == "Timesheets"));
                Assert.Equal("Login App", ((ApplicationTemplateEditor)Editor(admin).Editor).Template.ApplicationName);

                client.Answer("Yes");
                Open(admin, "applicationTemplateNavigator", templates.Single(t => t.ApplicationName == "Timesheets"));
                Assert.Equal("Timesheets", ((ApplicationTemplateEditor)Editor(admin).Editor).Template.ApplicationName);
                Assert.True(client.Answered);
                // Switching with Yes discards the edit, so the stored path stays the original one
                // and never becomes /usr/bin/true.
                Assert.Equal("stubs/LoginApp/loginapp", templates.Single(t => t.ApplicationName == "Login App").PathToApp);
            }
        }

        [Fact]
        public void DeletingATemplateAsksAndDeletesItsLoginsForEveryone()
        {
            using (var client = new ClientFixture())
            {
                var admin = OpenAdministration(client);
                var templates = client.Main.AllTemplates;
                Open(admin, "applicationTemplateNavigator", templates.Single(t => t.ApplicationName == "Timesheets"));
                ClientFixture.Find<TextBox>(Editor(admin), "textBoxName").Text = "Timesheets 2";
                // A click on another template selects it first; the changes are kept.
                var loginApp = templates.Single(t => t.ApplicationName == "Login App");
                ClientFixture.Field<ApplicationTemplateList>(admin, "applicationTemplateNavigator").SelectedTemplate = loginApp;
                // No at the switch prompt keeps Timesheets, with its unsaved rename, in the
                // editor. The Yes then given to Delete therefore removes Timesheets and leaves
                // Login App in place.
                client.Answer("No");
                Open(admin, "applicationTemplateNavigator", loginApp);
                client.Answer("Yes");
                ClientFixture.Find<Button>(Editor(admin), "buttonDelete").PerformClick();

                // Deletion shows up asynchronously. Afterwards the raw file must hold no
                // "Timesheets" at all, so the unsaved "Timesheets 2" name and every user's
                // Timesheets logins must be gone too.
                TestPrograms.WaitFor(() => Shown(admin), shown => !shown.Contains("Timesheets"));
                Assert.DoesNotContain("Timesheets", Stored(client.Server));
                Assert.DoesNotContain("Timesheets", Shown(admin));
                Assert.Contains("Login App", Shown(admin));
            }
        }

        [Fact]
        public void WorkgroupsOpenViewOnlyAndHideWhenTurnedOff()
        {
            using (var client = new ClientFixture())
            {
                var admin = OpenAdministration(client);
                // Single fails unless exactly one workgroup exists.
                Open(admin, "workgroupListControl", client.Main.AllGroups.Single());

                Assert.IsType<WorkgroupEditor>(Editor(admin).Editor);
                // A workgroup opens view-only, so the editor container hides its Save button.
                Assert.False(Editor(admin).ShowSaveButton);
                Assert.Contains(ClientFixture.Field<DevExpress.XtraNavBar.NavBarGroup>(admin, "navBarGroupWorkgroups"), ClientFixture.Field<DevExpress.XtraNavBar.NavBarControl>(admin, "navBarControl1").Groups);
            }
            using (var client = new ClientFixture())
            {
                // The setting is turned off before this second client opens the administration
                // form. The form must then leave the workgroups group out of the navigation bar.
                CalmeMex.Desktop.Client.Properties.Settings.Default["EnableWorkgroups"] = false;
                var admin = OpenAdministration(client);

                Assert.DoesNotContain(ClientFixture.Field<DevExpress.XtraNavBar.NavBarGroup>(admin, "navBarGroupWorkgroups"), ClientFixture.Field<DevExpress.XtraNavBar.NavBarControl>(admin, "navBarControl1").Groups);
            }
        }

        [Fact]
        public void UserSettingsAreKeptForTheNextStart()
        {
            using (var server = new ServerFixture())
            {
                // The restarted client below calls Start and Vault without LogOn. It relies on
                // this trust together with the AutoLogonNormal startup choice saved here.
                server.TrustDomainAccountOfAlice();
                using (var client = new ClientFixture(server))
                {
                    client.Start();
                    client.LogOn("alice", "alice-pass-2026");
                    client.Vault();
                    client.WhenShown<UserSettings>(settings =>
                    {
                        ClientFixture.Find<ComboBox>(settings, "comboBoxStartup").SelectedItem = AppStartup.AutoLogonNormal;
                        // ViewSize.Icons is expected to come back as the list's SmallIcon view
                        // after the restart.
                        ClientFixture.Find<ComboBox>(settings, "comboBoxView").SelectedItem = ViewSize.Icons;
                        ClientFixture.Find<Button>(settings, "buttonOk").PerformClick();
                    });
                    ClientFixture.Field<ToolStripItem>(SystemListener.VaultForm, "toolStripButtonSettings").PerformClick();
                    Assert.True(client.Answered);
                }
                using (var restarted = new ClientFixture(server, restart: true))
                {
                    restarted.Start();
                    var list = restarted.Vault();

                    // The user's display name shows that the restarted client signed in as that
                    // user on its own.
                    Assert.Equal("Alice Smith", restarted.Main.UserContext.LoginResult.User.Name);
                    Assert.Equal(BetterListViewView.SmallIcon, list.View);
                }
            }
        }
    }
}
