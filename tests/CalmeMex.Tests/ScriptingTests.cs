/*
 * Tests the parsers for the two auto-type script formats and the web script identifier.
 * DtcWebScript turns {Command selector}value{End} entries into ScriptCommand objects. In these
 * entries the selector's prefix picks FindBy, and malformed entries are flagged. It also reads the
 * ReplayTimeout and NoAutoLogon entries. DtcDesktopScript splits keystroke text into TextCommand
 * pieces and reads the options after {ChildWindow}. WebScriptIdentifier groups URLs by host. The
 * tests only construct objects and read their properties, so they need no server.
 */
using System.Linq;
using CalmeMex.Windows.Scripting;
using CalmeMex.Windows.Scripting.Desktop;
using CalmeMex.Windows.Scripting.Web;
using Xunit;

namespace CalmeMex.Tests
{
    public class WebScriptTests
    {
        [Fact]
        public void ParsesEachCommandWithItsSelector()
        {
            // The selectors, as the assertions map them: # gives Id, . gives Class, ~ gives Tag,
            // no prefix gives Name, and $ gives TypeAndValue with a type|value pair. A leading
            // number such as the 1 in DoClick becomes Index.
            var script = new DtcWebScript("{SetField #user}alice{End}{DoClick 1 .btn}{End}{SetChecked ~input}{End}" +
                                          "{SetField pass}secret{End}{SetField $submit|Go}{End}{BasicAuth}a:b{End}");
            var commands = script.Commands.Cast<ScriptCommand>().ToList();

            Assert.False(script.HasErrors);
            // The BasicAuth entry counts as the sixth command.
            Assert.Equal(6, commands.Count);
            AssertCommand(commands[0], CommandType.SetField, FindByOption.Id, "user", "alice", 0);
            AssertCommand(commands[1], CommandType.DoClick, FindByOption.Class, "btn", "", 1);
            AssertCommand(commands[2], CommandType.SetChecked, FindByOption.Tag, "input", "", 0);
            AssertCommand(commands[3], CommandType.SetField, FindByOption.Name, "pass", "secret", 0);
            AssertCommand(commands[4], CommandType.SetField, FindByOption.TypeAndValue, "submit|Go", "", 0);
            Assert.Equal(CommandType.BasicAuth, commands[5].Type);
            // Lhs holds the finished Basic authorization header value built from the user:password
            // text, not the raw text.
            Assert.Equal("Basic YTpi", commands[5].Lhs);
        }

        private static void AssertCommand(ScriptCommand command, CommandType type, FindByOption findBy, string lhs, string rhs, int index)
        {
            Assert.Equal(type, command.Type);
            Assert.Equal(findBy, command.FindBy);
            Assert.Equal(lhs, command.Lhs);
            Assert.Equal(rhs, command.Rhs);
            Assert.Equal(index, command.Index);
        }

        /// <summary>
        /// Each input is malformed in one way: an unknown command name, no closing brace after the
        /// selector, an extra word before the selector, or no selector at all. The bad entry is
        /// still kept in Commands and also listed in CommandsWithErrors.
        /// </summary>
        [Theory]
        [InlineData("{Click #go}{End}")]
        [InlineData("{SetField #user alice{End}")]
        [InlineData("{SetField x #user}alice{End}")]
        [InlineData("{SetField}alice{End}")]
        public void KeepsAndFlagsABadEntry(string text)
        {
            var script = new DtcWebScript(text);

            Assert.True(script.HasErrors);
            Assert.Single(script.CommandsWithErrors);
            Assert.Single(script.Commands);
        }

        [Fact]
        public void ReadsReplayTimeoutAndNoAutoLogon()
        {
            // TimeOutInSeconds reads the ReplayTimeout value, and is -1 when the script has no
            // such entry.
            Assert.Equal(30, new DtcWebScript("{ReplayTimeout}30{End}").TimeOutInSeconds);
            Assert.Equal(-1, new DtcWebScript("{SetField #u}a{End}").TimeOutInSeconds);
            Assert.True(new DtcWebScript("{NoAutoLogon}{End}").NoAutoLogon);
            Assert.False(new DtcWebScript("{SetField #u}a{End}").NoAutoLogon);
            // ReplayTimeout and NoAutoLogon only set script options. They add no commands, which
            // leaves only the SetField entry in Commands.
            var script = new DtcWebScript("{ReplayTimeout}30{End}{NoAutoLogon}{End}{SetField #u}a{End}");
            Assert.True(script.NoAutoLogon);
            Assert.Equal("u", ((ScriptCommand)script.Commands.Single()).Lhs);
        }
    }

    public class DesktopScriptTests
    {
        [Fact]
        public void SplitsTextWaitsAndChildWindows()
        {
            // {Wait 500} ends the first text piece and attaches a 500 ms wait to it rather than
            // becoming its own command. {End} closes the second piece. The options after the
            // ChildWindow caption set the regex, the mandatory flag and the timeout.
            var script = new DtcDesktopScript("alice{TAB}{Wait 500}secret{ENTER}{End}" +
                                              "{ChildWindow Change Password} regex=\"^Change .*$\" mandatory=false timeout=300{End}");
            var commands = script.Commands;

            Assert.Equal(3, commands.Count);
            var first = Assert.IsType<TextCommand>(commands[0]);
            Assert.Equal("alice{TAB}", first.KeyScript);
            Assert.True(first.HasWait);
            Assert.Equal(500, first.WaitPeriodMs);
            var second = Assert.IsType<TextCommand>(commands[1]);
            Assert.Equal("secret{ENTER}", second.KeyScript);
            Assert.False(second.HasWait);
            var child = Assert.IsType<WaitForChildWindowCommand>(commands[2]);
            Assert.Equal("Change Password", child.Caption);
            Assert.Equal("^Change .*$", child.Regex);
            Assert.False(child.Mandatory);
            Assert.Equal(300, child.Timeout);
            Assert.False(script.NoAutoLogon);
        }

        [Fact]
        public void ChildWindowKeepsDefaultsAndFlagsAnUnknownOption()
        {
            // Defaults when no option is given: mandatory, a regex template with a {0} slot for
            // the caption, and a 2000 ms timeout.
            var plain = (WaitForChildWindowCommand)new DtcDesktopScript("{ChildWindow Login}{End}").Commands.Single();
            Assert.True(plain.Mandatory);
            Assert.Equal("^.*{0}.*$", plain.Regex);
            Assert.Equal(2000, plain.Timeout);

            var script = new DtcDesktopScript("{ChildWindow Login} colour=red{End}");
            Assert.True(script.HasErrors);
            // An unknown option name is not ignored; it is named in the entry's ErrorText.
            Assert.Contains("colour", script.CommandsWithErrors.Single().ErrorText);
        }

        [Fact]
        public void DetectsNoAutoLogonInAnyCase()
        {
            // The lower-case tag is still recognised. Unlike in the web format, NoAutoLogon stays
            // in the desktop command list at index 0, and the text after it becomes a separate
            // TextCommand.
            var script = new DtcDesktopScript("{noautologon}user{End}");

            Assert.True(script.NoAutoLogon);
            Assert.IsType<NoAutoLogonCommand>(script.Commands[0]);
            Assert.Equal("user", ((TextCommand)script.Commands[1]).KeyScript);
        }
    }

    public class WebScriptIdentifierTests
    {
        [Fact]
        public void ComparesByHostAndTitlesFromTheHost()
        {
            var login = new WebScriptIdentifier("http://www.example.com/login");
            var home = new WebScriptIdentifier(" https://www.example.com/home ");

            Assert.Equal(login, home);
            Assert.Equal(login.GetHashCode(), home.GetHashCode());
            Assert.NotEqual(login, new WebScriptIdentifier("http://other.example.org/login"));
            Assert.Equal("www.example.com", login.BaseUrl);
            Assert.Equal("Example", login.Title);
            Assert.Equal(-1, login.TimeoutInSeconds);
            Assert.Contains("https://www.example.com/home", home.FullUrls);
        }
    }
}
