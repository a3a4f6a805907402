/*
 * Service-level tests run against ServerFixture. They cover logon by password, by Active Directory
 * through a directory file named in CALMEMEX_AD_DIRECTORY, and offline from cache. They also cover
 * loading, saving and deleting vault items through BookmarkService, the request-a-template
 * workflow, and the password generator's policy rules. Several tests stop the server partway
 * through to force the offline path, then start it again before the fixture is disposed. The three
 * server-backed classes share the Service collection, so xUnit runs them one after another. They
 * also share the fixture's static keys, cache folder and environment variable.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using CalmeMex.ActiveDirectory;
using CalmeMex.Desktop.Service;
using CalmeMex.Desktop.Service.Helpers;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.Models;
using Newtonsoft.Json.Linq;
using Xunit;

namespace CalmeMex.Tests
{
    [Collection("Service")]
    public class LogonServiceTests
    {
        [Fact]
        public async Task LogsOnWithTheRightPasswordOnly()
        {
            using (var server = new ServerFixture())
            {
                // A successful logon fills the login result, the user's roles, the business
                // details and a decrypted person key.
                var logon = await server.LogonAsync(new UserPasswordLogonProvider("admin", "admin-pass-2026"));
                var context = logon.UserContext;

                Assert.True(context.LoginResult.Successful);
                Assert.True(context.LoginResult.HasWebConnectivity);
                Assert.Equal("Ada Admin", context.LoginResult.User.Name);
                Assert.True(context.LoginResult.User.HasRole((int)BaseRoleType.CompanyAdministrator));
                Assert.Equal("Example Trading", context.LoginResult3.BusinessName);
                Assert.True(context.HasClearPersonAesKey);
                Assert.False(context.EncryptionUpgradeRequired);

                // A wrong password still reaches the server, so HasWebConnectivity is true and
                // Result carries the server's message.
                var wrong = await server.LogonAsync(new UserPasswordLogonProvider("admin", "wrong"));
                Assert.False(wrong.UserContext.LoginResult.Successful);
                Assert.True(wrong.UserContext.LoginResult.HasWebConnectivity);
                Assert.Equal("The user name or password is not correct.", wrong.UserContext.LoginResult.Result);
            }
        }

        [Fact]
        public async Task LetsADomainUserInThroughActiveDirectory()
        {
            var directory = Path.GetTempFileName();
            // This directory file also lists a Sales group, which the group assertion below reads
            // back. The variable is set before the fixture exists.
            File.WriteAllText(directory, $"<directory domain='CALMEMEX' server='dc1'><user samAccountName='{Environment.UserName}' displayName='Alice Smith'><group>Sales</group></user></directory>");
            Environment.SetEnvironmentVariable("CALMEMEX_AD_DIRECTORY", directory);
            try
            {
                using (var server = new ServerFixture())
                {
                    var seed = JObject.Parse(File.ReadAllText(server.DataFile));
                    // The same edit that TrustDomainAccountOfAlice makes, done by hand. Here the
                    // directory file lives outside the fixture folder, so the finally block
                    // deletes it.
                    seed["Users"][1]["AdAccount"] = @"CALMEMEX\" + Environment.UserName;
                    File.WriteAllText(server.DataFile, seed.ToString());
                    // Restarting the server makes it read the edited data file.
                    server.Stop();
                    server.Start();

                    Assert.True(DesktopAdFuncs.UserIsDomainUser());
                    Assert.Equal(new[] { "Sales" }, DesktopAdFuncs.GetCurrentUserDetails().Groups);
                    var logon = await server.LogonAsync(new AdLogonProvider());

                    Assert.True(logon.UserContext.LoginResult.Successful);
                    Assert.Equal("Alice Smith", logon.UserContext.LoginResult.User.Name);
                }
            }
            finally
            {
                Environment.SetEnvironmentVariable("CALMEMEX_AD_DIRECTORY", null);
                File.Delete(directory);
            }
            // With the variable cleared, the same operating system user no longer counts as a
            // domain user.
            Assert.False(DesktopAdFuncs.UserIsDomainUser());
        }

        [Fact]
        public async Task OfflineLetsInOnlyAUserWhoLoggedOnBefore()
        {
            using (var server = new ServerFixture())
            {
                // The first online logon leaves behind what a later offline logon relies on.
                await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"));
                server.Stop();

                // With the server stopped, the logon falls back to offline. Successful and
                // HasWebConnectivity are both false, but the user name is filled in and the person
                // key is decrypted, which is how this offline success shows.
                var offline = await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"));
                Assert.False(offline.UserContext.LoginResult.Successful);
                Assert.False(offline.UserContext.LoginResult.HasWebConnectivity);
                Assert.Equal("alice", offline.UserContext.LoginResult.UserName);
                Assert.True(offline.UserContext.HasClearPersonAesKey);

                var wrongPassword = await server.LogonAsync(new UserPasswordLogonProvider("alice", "wrong"));
                // A wrong password gets no user name, and neither does a user who never logged on
                // at this fixture, such as admin here.
                Assert.Null(wrongPassword.UserContext.LoginResult.UserName);
                var stranger = await server.LogonAsync(new UserPasswordLogonProvider("admin", "admin-pass-2026"));
                Assert.Null(stranger.UserContext.LoginResult.UserName);
                // Started again before Dispose stops it.
                server.Start();
            }
        }
    }

    [Collection("Service")]
    public class BookmarkServiceTests
    {
        [Fact]
        public async Task LoadsTheVaultAndDecryptsItsLogins()
        {
            using (var server = new ServerFixture())
            {
                var logon = await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"));
                var service = await server.LoadAsync(logon.UserContext);

                Assert.True(service.UserDataCache.IsValid);
                Assert.False(service.UserDataCache.IsOfflineCache);
                // The seed holds 5 bookmarks and 6 templates for alice. It also has one group,
                // Sales, with two templates in the order shown, and one grouped credential.
                Assert.Equal(5, service.AllBookmarks.Count);
                var web = service.AllBookmarks.Single(b => b.Title == "Example Web Login");
                Assert.Equal("alice", web.UserName);
                Assert.Equal("web-secret", web.Password);
                Assert.True(web.ApplicationTemplate.IsWebTemplate);
                Assert.Equal(6, service.AllTemplates.Count);
                Assert.Equal("Sales", service.AllGroups.Single().Name);
                Assert.Equal(new[] { "Login App", "Example Web Login" }, service.AllGroups.Single().Templates.Select(t => t.ApplicationName));
                Assert.Equal("Corporate Account", service.AllGroupedCredentials.Single().Name);
            }
        }

        [Fact]
        public async Task SavesNewAndEditedLoginsThatReadBackDecrypted()
        {
            using (var server = new ServerFixture())
            {
                var logon = await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"));
                var service = await server.LoadAsync(logon.UserContext);
                // The new bookmark has no DataSetInstanceId until SaveBookmarkDataAsync, which is
                // asserted below.
                var created = service.CreateNewBookmark(service.AllTemplates.Single(t => t.ApplicationName == "Login App"));
                created.UserName = "bob";
                created.Password = "new-secret";
                var edited = service.AllBookmarks.Single(b => b.Title == "Example Web Login");
                edited.Password = "changed-secret";
                // IsModified is set by hand alongside the password change.
                edited.IsModified = true;

                var response = await service.SaveBookmarkDataAsync();

                Assert.True(response.Successful);
                Assert.True(created.DataSetInstanceId > 0);
                Assert.False(service.UserDataCache.IsDisabled);
                // The plain new password must not appear anywhere in the server's data file.
                Assert.DoesNotContain("new-secret", File.ReadAllText(server.DataFile));
                server.Stop();
                // Restarting the server makes the reload below read from the data file.
                server.Start();
                var reloaded = await server.LoadAsync((await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"))).UserContext);
                Assert.Equal("new-secret", reloaded.AllBookmarks.Single(b => b.DataSetInstanceId == created.DataSetInstanceId).Password);
                Assert.Equal("changed-secret", reloaded.AllBookmarks.Single(b => b.Title == "Example Web Login").Password);
            }
        }

        [Fact]
        public async Task DeletesALoginAndATemplateWithItsLogins()
        {
            using (var server = new ServerFixture())
            {
                var admin = await server.LoadAsync((await server.LogonAsync(new UserPasswordLogonProvider("admin", "admin-pass-2026"))).UserContext);
                var template = admin.AllTemplates.Single(t => t.ApplicationName == "Example Web Login");
                // The administrator deletes the template, and with it every bookmark using it,
                // which leaves the admin's own bookmark list empty.
                Assert.True((await admin.DeleteTemplateAsync(template)).Successful);
                Assert.DoesNotContain(template, admin.AllTemplates);
                Assert.Empty(admin.AllBookmarks);

                var alice = await server.LoadAsync((await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"))).UserContext);
                Assert.DoesNotContain(alice.AllBookmarks, b => b.Title == "Example Web Login");
                // Alice is not an administrator, so deleting a template fails for her.
                Assert.False((await alice.DeleteTemplateAsync(alice.AllTemplates.First())).Successful);
                await alice.DeleteBookmarkAsync(alice.AllBookmarks.Single(b => b.Title == "Login App"));

                var reloaded = await server.LoadAsync((await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"))).UserContext);
                // The remaining seeded bookmarks, in the order the server returns them.
                Assert.Equal(new[] { "Office Safe Combination", "Corporate Mail", "Timesheets" }, reloaded.AllBookmarks.Select(b => b.Title));
            }
        }

        [Fact]
        public async Task LoadsTheOfflineCacheWhenTheServerIsGone()
        {
            using (var server = new ServerFixture())
            {
                // The first online load fills the offline cache.
                await server.LoadAsync((await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"))).UserContext);
                server.Stop();

                var logon = await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"));
                // With the server stopped, the same calls load the cache instead. It is marked
                // offline and read-only, and its bookmarks still decrypt with the keys from the
                // offline logon.
                var service = await server.LoadAsync(logon.UserContext);

                Assert.True(service.UserDataCache.IsValid);
                Assert.True(service.UserDataCache.IsOfflineCache);
                Assert.True(service.UserDataCache.IsReadOnly);
                Assert.StartsWith("Offline", service.UserDataCache.MessageToUser);
                Assert.Equal("web-secret", service.AllBookmarks.Single(b => b.Title == "Example Web Login").Password);
                server.Start();
            }
        }
    }

    [Collection("Service")]
    public class WorkflowServiceTests
    {
        [Fact]
        public async Task ARequestForATemplateReachesTheAdministratorsTaskList()
        {
            using (var server = new ServerFixture())
            {
                var alice = new MimevelWorkflowService((await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"))).UserContext, "MimevelServer");
                // Loads the workflow model with id 1000 for alice.
                await alice.LoadWorkflowModelsAsync(new List<int> { 1000 }, true);
                Assert.Equal("New Application Template", alice.Models.Single().Name);
                // The request creates a workflow instance named after the requested application.
                Assert.True((await alice.RequestNewTemplateAsync("Payroll", "http://localhost/payroll", "Please")).Successful);
                Assert.Equal("Payroll", alice.Instances.Single().ApplicationName);
                // Alice is not an administrator, so asking for the admin task list throws.
                await Assert.ThrowsAnyAsync<Exception>(() => alice.GetAdminTasksAsync());

                var admin = new MimevelWorkflowService((await server.LogonAsync(new UserPasswordLogonProvider("admin", "admin-pass-2026"))).UserContext, "MimevelServer");
                // The administrator sees alice's request as the only task; after it is completed,
                // the list is empty.
                var task = (await admin.GetAdminTasksAsync()).Single();
                Assert.Equal("alice", task.RequestedBy);
                Assert.True((await admin.CompleteTaskAsync(task.WorkflowInstanceId, "Completed")).Successful);
                Assert.Empty(await admin.GetAdminTasksAsync());
            }
        }
    }

    public class PasswordGeneratorTests
    {
        [Fact]
        public void GeneratesPasswordsThatKeepThePolicy()
        {
            // The loop runs 20 times because the output is random. Each result must be exactly 12
            // characters, meet every rule, and use only # or ! as special characters.
            var policy = new PasswordPolicy { MaximumNumberCharacters = 12, RequireUppercaseAlphabetic = true, RequireLowercaseAlphabetic = true, RequireNumeric = true, RequireSpecial = true, PermittedSpecialCharacters = "#!" };
            for (var i = 0; i < 20; i++)
            {
                var password = PasswordGenerator.GeneratePassword(policy);
                Assert.Equal(12, password.Length);
                Assert.True(PasswordGenerator.ValidatePassword(password, policy), password);
                Assert.All(password.Where(c => !char.IsLetterOrDigit(c)), c => Assert.Contains(c, "#!"));
            }
        }

        /// <summary>
        /// The cases in order: valid; too short (5 characters against a minimum of 8); too long (18
        /// against a maximum of 16); no upper case; no lower case; no digit; and ?, which is not a
        /// permitted special character.
        /// </summary>
        [Theory]
        [InlineData("Abcdef12", true)]
        [InlineData("Abc12", false)]
        [InlineData("Abcdefghijklmnop12", false)]
        [InlineData("abcdef12", false)]
        [InlineData("ABCDEF12", false)]
        [InlineData("Abcdefgh", false)]
        [InlineData("Abcdef1?", false)]
        public void ValidatesEachRuleOfThePolicy(string password, bool valid)
        {
            var policy = new PasswordPolicy { MinimumNumberCharacters = 8, MaximumNumberCharacters = 16, RequireUppercaseAlphabetic = true, RequireLowercaseAlphabetic = true, RequireNumeric = true, PermittedSpecialCharacters = "#" };
            Assert.Equal(valid, PasswordGenerator.ValidatePassword(password, policy));
        }
    }
}
