/*
 * Tests the script runner and the browser add-on against pages that are written to temporary files
 * and loaded into a WebBrowser. ScriptRunnerTests builds a DtcScriptRunner over the browser and
 * its HTMLDocument and runs it. It then checks field values, checked states, the clicks the
 * document recorded, the error status and the navigations the browser queued. BhoTests sites the
 * add-on on a browser, runs a script through it and releases it with SetSite(null). It also checks
 * that registering twice leaves one key, which unregistering removes.
 */
using System;
using System.IO;
using System.Linq;
using CalmeMex.Desktop.BHO;
using CalmeMex.Windows.Scripting;
using CalmeMex.Windows.Scripting.Web;
using Microsoft.Win32;
using mshtml;
using SHDocVw;
using Xunit;

namespace CalmeMex.Tests
{
    public class ScriptRunnerTests
    {
        /// <summary>
        /// Two inputs share the name password and two checkboxes follow, so commands must pick by
        /// position. In document order the inputs are user (0), the two password fields (1 and 2),
        /// remember (3), terms (4) and submit (5).
        /// </summary>
        private const string LoginPage = "<html><body><form>"
            + "<input id='user' name='user'><input name='password' type='password'><input name='password' type='password'>"
            + "<input type='checkbox' name='remember'><input type='checkbox' name='terms'>"
            + "<input type='submit' value='Go' name='submit'><button class='btn primary' id='login'>Log in</button>"
            + "</form></body></html>";

        /// <summary>
        /// Each call writes the page to its own temporary file, loads it into a new browser and
        /// then deletes the file, so tests never share a page.
        /// </summary>
        private static WebBrowser Browse(string html)
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, html);
            var browser = new WebBrowser();
            browser.Load(file, null);
            File.Delete(file);
            return browser;
        }

        private static DtcScriptRunner Run(WebBrowser browser, string script)
        {
            var runner = new DtcScriptRunner(browser, (HTMLDocument)browser.Document, new DtcWebScript(script));
            runner.Run();
            return runner;
        }

        /// <summary>
        /// Reads the value attribute of the index-th element with this tag, counting from zero in
        /// document order.
        /// </summary>
        private static string Value(HTMLDocument document, string tag, int index)
        {
            return (string)document.getElementsByTagName(tag).item(index, null).getAttribute("value");
        }

        [Fact]
        public void EachCommandFindsItsElement()
        {
            var browser = Browse(LoginPage);
            var document = (HTMLDocument)browser.Document;

            // As the assertions read it, '#user' picks by id and '1 password' picks the second
            // element named password. '4 ~input' picks the fifth input, '$submit|Go' the input
            // named submit with value Go, and '.btn' the element with that class.
            var runner = Run(browser, "{SetField #user}alice{End}{SetField 1 password}s3cret{End}{SetChecked 4 ~input}{End}"
                                      + "{DoClick $submit|Go}{End}{DoClick .btn}{End}");

            Assert.Equal(DtcRunnerStatus.FinishedOk, runner.Status);
            Assert.Equal("alice", Value(document, "input", 0));
            // The first password field stays empty, which shows that the leading number counts
            // from zero among the elements that match.
            Assert.Equal("", Value(document, "input", 1));
            Assert.Equal("s3cret", Value(document, "input", 2));
            Assert.False(((HTMLInputElement)document.getElementsByTagName("input").item(3, null)).@checked);
            Assert.True(((HTMLInputElement)document.getElementsByTagName("input").item(4, null)).@checked);
            // Clicks holds each clicked element in the order the script clicked them.
            Assert.Equal(new[] { "input[submit]", "button#login" }, document.Clicks);
        }

        [Fact]
        public void AMissingElementEndsTheRunWithItsCommand()
        {
            var browser = Browse(LoginPage);

            var runner = Run(browser, "{SetField #user}alice{End}{DoClick #missing}{End}{SetField password}x{End}");

            Assert.Equal(DtcRunnerStatus.FinishedError, runner.Status);
            Assert.Equal("missing", runner.CommandWithError.Lhs);
            Assert.Contains("Could not find element with Id of missing", runner.ErrorMessage);
            // Input 1 is the first password field. It stays empty because the run stopped at the
            // failing DoClick, so the SetField after it never ran.
            Assert.Equal("", Value((HTMLDocument)browser.Document, "input", 1));
        }

        [Fact]
        public void BasicAuthNavigatesAgainWithTheHeader()
        {
            var browser = Browse(LoginPage);

            var runner = Run(browser, "{BasicAuth}alice:s3cret{End}");

            Assert.Equal(DtcRunnerStatus.FinishedOk, runner.Status);
            // TryTake removes the navigation that the runner queued, so the test can compare its
            // URL with the page's own URL and check its Authorization header.
            Assert.True(browser.NavigationRequests.TryTake(out var request));
            Assert.Equal(((HTMLDocument)browser.Document).url, request.Url);
            Assert.Equal("Authorization: Basic YWxpY2U6czNjcmV0", request.Headers);
        }
    }

    public class BhoTests
    {
        [Fact]
        public void ASitedAddOnRunsAScriptOnThePage()
        {
            var file = Path.GetTempFileName();
            File.WriteAllText(file, "<html><body><input id='user'><input name='password' type='password'></body></html>");
            var browser = new WebBrowser();
            var addOn = new BHO();

            // SetSite returns 0 both when it sites the add-on here and when it releases it with
            // null below.
            Assert.Equal(0, addOn.SetSite(browser));
            browser.Load(file, null);
            addOn.RunScript("{SetField #user}alice{End}{SetField password}s3cret{End}");

            var document = (HTMLDocument)browser.Document;
            Assert.Equal(new[] { "user=alice", "password=s3cret" }, document.FormFields().ToArray());
            Assert.Equal(0, addOn.SetSite(null));
            File.Delete(file);
        }

        [Fact]
        public void RegistersAgainOverItsOwnKeyAndUnregisters()
        {
            // Pointing Mono's registry at a new temporary folder keeps registration writes out of
            // any registry other tests or programs use.
            Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString()));
            var ourKey = BHO.BHOKEYNAME + "\\" + typeof(BHO).GUID.ToString("B");

            BHO.RegisterBHO(typeof(BHO));
            // The second call has to replace the key the first call made rather than fail, so the
            // value read afterwards comes from one key.
            BHO.RegisterBHO(typeof(BHO));
            Assert.Equal(1, Registry.LocalMachine.OpenSubKey(ourKey).GetValue("NoExplorer"));

            BHO.UnregisterBHO(typeof(BHO));
            Assert.Null(Registry.LocalMachine.OpenSubKey(ourKey));
        }
    }
}
