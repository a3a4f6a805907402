/*
 * Tests the desktop launcher end to end. Each test builds a bookmark that points at a stub login
 * program and launches it through LauncherFactory. It then reads back what the stub wrote to a
 * temporary output file, which shows which keystrokes were typed. Login builds the bookmark, and
 * Launch starts it, polls the output file until enough lines appear, and kills the process
 * afterwards. Tests that need stored data or a session first log on against a ServerFixture, which
 * also fills the static BookmarkEncryptionHelper keys. The Desktop collection makes xUnit run
 * these tests one after another rather than in parallel.
 */
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using CalmeMex.Desktop.Client.PluginInterface;
using CalmeMex.Desktop.Service.BusinessObjects;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common.DesktopClient;
using Xunit;

namespace CalmeMex.Tests
{
    [Collection("Desktop")]
    public class DesktopLaunchTests
    {
        /// <summary>
        /// Builds an unsaved bookmark for the stub. The script becomes the auto-type expression,
        /// and the output path is passed to the stub as --out. When program is null, the default
        /// LoginApp stub under TestPrograms.Root is used. The template is marked as a desktop
        /// application so the launcher treats the bookmark as one.
        /// </summary>
        private static BookmarkedApplication Login(string script, string outFile, string program = null)
        {
            var template = new DesktopApplicationTemplate { TemplateTypeId = DesktopApplicationTemplate.DesktopApplication, ApplicationName = "Login App" };
            var bookmark = new DesktopBookmark
            {
                Title = "Login App",
                PathToApp = program ?? Path.Combine(TestPrograms.Root, "stubs", "LoginApp", "loginapp"),
                CommandLineArgs = $"--out \"{outFile}\"",
                AutoTypeExpression = script,
                ApplicationTemplate = template,
                EncryptedBookmarkKey = null
            };
            return new BookmarkedApplication { Bookmark = bookmark };
        }

        /// <summary>
        /// Launches with no service and no child action, then polls the output file with a 3000 ms
        /// limit until its text splits on newlines into more than lines parts. For example, lines =
        /// 1 needs at least one newline, so it waits for one complete typed line. The finally block
        /// kills the stub even if the wait throws, and the null check covers a launch that started
        /// no process.
        /// </summary>
        private static string Launch(BookmarkedApplication bmApp, string outFile, int lines)
        {
            try
            {
                LauncherFactory.Launch(null, bmApp, null);
                // With lines = 0 even an empty file passes, because splitting an empty string
                // gives one part, so the text is returned at once.
                return TestPrograms.WaitFor(() => File.ReadAllText(outFile), text => text.Split('\n').Length > lines, 3000).Trim();
            }
            finally
            {
                bmApp.Process?.Kill();
            }
        }

        [Fact]
        public async Task TypesTheCredentialsIntoTheStartedProgram()
        {
            using (var server = new ServerFixture())
            {
                await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"));
                var outFile = Path.GetTempFileName();
                // Types the user name, TAB, the password and ENTER, then waits up to 5000 ms for a
                // child window captioned Welcome. The braces inside the password must reach the
                // stub literally, as the expected output below shows, and must not be read as key
                // names.
                var bmApp = Login("{Username}{TAB}{Password}{ENTER}{End}{ChildWindow Welcome} timeout=5000{End}", outFile);
                bmApp.Bookmark.UserName = "alice";
                bmApp.Bookmark.Password = "p{a}ss";

                // The stub reports what it received as user=...;password=..., which here is one
                // line.
                Assert.Equal("user=alice;password=p{a}ss", Launch(bmApp, outFile, 1));
                Assert.False(bmApp.Bookmark.HadLauncherError);
                Assert.True(bmApp.ProcessId > 0);
            }
        }

        [Theory]
        [InlineData("true", true)]
        [InlineData("false", false)]
        public async Task AChildWindowThatNeverAppearsFailsOnlyAMandatoryScript(string mandatory, bool error)
        {
            using (var server = new ServerFixture())
            {
                await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"));
                var outFile = Path.GetTempFileName();
                // Doubled braces in the interpolated string become single braces. No window called
                // Nowhere appears within the 500 ms timeout. When the script is mandatory, it
                // stops before typing. When it is not, it goes on to type bob and ENTER with no
                // password.
                var bmApp = Login($"{{ChildWindow Nowhere}} mandatory={mandatory} timeout=500{{End}}{{Username}}{{ENTER}}", outFile);
                bmApp.Bookmark.UserName = "bob";

                // In the error case lines is 0, so Launch returns the file as it is at once, which
                // is empty because nothing was typed into the new temp file.
                var typed = Launch(bmApp, outFile, error ? 0 : 1);

                Assert.Equal(error, bmApp.Bookmark.HadLauncherError);
                Assert.Equal(error ? string.Empty : "user=bob;password=", typed);
            }
        }

        [Fact]
        public void NoAutoLogonStartsTheProgramWithoutTyping()
        {
            var outFile = Path.GetTempFileName();
            // No server is needed here, because {NoAutoLogon} starts the program without typing
            // anything.
            var bmApp = Login("{NoAutoLogon}{Username}{ENTER}", outFile);

            // Waits as long as a typed line may take to arrive.
            Assert.Equal(string.Empty, Launch(bmApp, outFile, 1));
            Assert.True(bmApp.ProcessId > 0);
            Assert.False(bmApp.Bookmark.HadLauncherError);
        }

        [Fact]
        public void AMissingProgramIsReported()
        {
            // Points the bookmark at a program path that does not exist; the output file is never
            // read.
            var bmApp = Login("{Username}", Path.GetTempFileName(), "/nonexistent/program");

            // Called directly rather than through Launch, because no process starts and there is
            // nothing to kill or poll.
            LauncherFactory.Launch(null, bmApp, null);

            Assert.True(bmApp.Bookmark.HadLauncherError);
            // A missing program is recorded on the template as well as flagging the bookmark.
            Assert.False(bmApp.Bookmark.ApplicationTemplate.ApplicationExistsOnPC);
        }

        [Fact]
        public async Task AChangePasswordActionSetsAndSavesTheNewPassword()
        {
            using (var server = new ServerFixture())
            {
                // Loads the seeded vault through the server. Its Login App bookmark holds a
                // PathToApp relative to TestPrograms.Root, which is rebased below.
                var service = await server.LoadAsync((await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"))).UserContext);
                var bookmark = service.AllBookmarks.Single(b => b.Title == "Login App");
                var outFile = Path.GetTempFileName();
                bookmark.PathToApp = Path.Combine(TestPrograms.Root, bookmark.PathToApp);
                bookmark.CommandLineArgs = $"--out \"{outFile}\"";
                var bmApp = new BookmarkedApplication { Bookmark = bookmark };
                try
                {
                    // Runs the template's single child action. The stub first receives the login
                    // line and then a newpassword line with the value the action set.
                    LauncherFactory.Launch(service, bmApp, bookmark.ApplicationTemplate.ChildActions.Single());
                }
                finally
                {
                    bmApp.Process?.Kill();
                }

                Assert.False(bookmark.HadLauncherError);
                // The seeded password app-secret must have been replaced on the bookmark object.
                Assert.NotEqual("app-secret", bookmark.Password);
                Assert.Equal($"user=alice;password=app-secret\nnewpassword={bookmark.Password}", File.ReadAllText(outFile).Trim());
                // A fresh logon and load reads the vault back from the server, which shows the new
                // password was saved and not only changed in memory.
                var reloaded = await server.LoadAsync((await server.LogonAsync(new UserPasswordLogonProvider("alice", "alice-pass-2026"))).UserContext);
                Assert.Equal(bookmark.Password, reloaded.AllBookmarks.Single(b => b.Title == "Login App").Password);
            }
        }
    }
}
