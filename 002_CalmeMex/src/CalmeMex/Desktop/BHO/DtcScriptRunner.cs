/*
 * Executes a parsed DtcWebScript against one loaded HTML page, command by command in script order,
 * and stops at the first command that fails. Each command's FindBy and Lhs select an element
 * through GetElement, which can use the class and type-and-value lookups in ElementExtensions; Rhs
 * supplies the value to write. Status moves from NotStarted to Running to FinishedOk or
 * FinishedError. On error, CommandWithError and usually ErrorMessage say why. The basic-auth step
 * instead reloads the current URL with an Authorization header.
 */
using System;
using System.Linq;
using mshtml;
using CalmeMex.Windows.Scripting;
using CalmeMex.Windows.Scripting.Web;
using SHDocVw;

namespace CalmeMex.Desktop.BHO
{
    public class DtcScriptRunner
    {
        /// <summary>
        /// Static, so the pending URL and header outlive this runner and are shared by every runner
        /// in the process; DoBasicAuth sets both, and nothing here clears them.
        /// </summary>
        public static string BasicAuthPendingUrl { get; set; }
        public static string BasicAuthPendingHeader { get; set; }

        private HTMLDocument Document { get; set; }
        private WebBrowser Browser { get; set; }
        public DtcScript Script { get; private set; }

        public DtcRunnerStatus Status { get; private set; }
        public ScriptCommand CommandWithError { get; private set; }
        public string ErrorMessage { get; private set; }
        public DtcScriptRunner(WebBrowser browser, HTMLDocument document, DtcScript dtcScript)
        {
            Document = document;
            Browser = browser;
            Script = dtcScript;
            Status = DtcRunnerStatus.NotStarted;
        }

        public void Run()
        {
            Status = DtcRunnerStatus.Running;

            // Script must be a DtcWebScript or this cast throws. A command type outside the four
            // cases leaves ok false, so it stops the run with FinishedError and no ErrorMessage of
            // its own.
            foreach (var command in ((DtcWebScript)Script).Commands.OfType<ScriptCommand>())
            {
                bool ok = false;
                switch (command.Type)
                {
                    case CommandType.SetField:
                        ok = DoSetField(command);
                        break;
                    case CommandType.DoClick:
                        ok = DoClick(command);
                        break;
                    case CommandType.SetChecked:
                        ok = DoSetChecked(command);
                        break;
                    case CommandType.BasicAuth:
                        ok = DoBasicAuth(command);
                        break;
                }

                if (!ok)
                {
                    Status = DtcRunnerStatus.FinishedError;
                    CommandWithError = command;
                    return;
                }
            }

            Status = DtcRunnerStatus.FinishedOk;
        }

        /// <summary>
        /// Lhs holds the whole Authorization value; for example, Lhs "Basic abc=" yields the header
        /// "Authorization: Basic abc=". Navigate reloads the same URL in the current window, while
        /// later commands keep using the Document reference this runner holds.
        /// </summary>
        private bool DoBasicAuth(ScriptCommand command)
        {
            try
            {
                BasicAuthPendingUrl = Document.url;
                BasicAuthPendingHeader = command.Lhs;
                var header = $"Authorization: {BasicAuthPendingHeader}";
                Browser.Navigate(Document.url, null, "_self", null, header);
                return true;
            }
            catch (Exception e)
            {
                ErrorMessage = e.Message;
                Status = DtcRunnerStatus.FinishedError;
                CommandWithError = command;
                return false;
            }
        }

        /// <summary>
        /// Writes Rhs as the element's value attribute, and as its inner text if that throws. A
        /// missing element returns false, with the ErrorMessage that GetElement set.
        /// </summary>
        private bool DoSetField(ScriptCommand command)
        {
            try
            {
                var element = GetElement(command);
                if (element != null)
                {
                    try
                    {
                        element.setAttribute("value", command.Rhs, 1);
                        return true;
                    }
                    catch (Exception)
                    {
                        try
                        {
                            element.innerText = command.Rhs;
                            return true;
                        }
                        catch (Exception)
                        {
                            return false;
                        }
                    }
                }

                return false;
            }
            catch (Exception e)
            {
                ErrorMessage = e.Message;
                return false;
            }
        }

        /// <summary>
        /// Lhs is the lookup key, and Index picks among several matches, while Id ignores Index.
        /// For example, FindBy Class, Lhs "btn", Index 1 gives the second element whose class list
        /// contains btn, or null when there are fewer than two. An unhandled FindBy also gives
        /// null, which sets ErrorMessage; the callers decide whether that fails the command.
        /// </summary>
        private IHTMLElement GetElement(ScriptCommand command)
        {
            IHTMLElement element = null;

            if (command.FindBy == FindByOption.Id)
            {
                element = Document.getElementById(command.Lhs);
            }
            else if (command.FindBy == FindByOption.Name)
            {
                element = Document.getElementsByName(command.Lhs).item(Type.Missing, command.Index);
            }
            else if (command.FindBy == FindByOption.Class)
            {
                element = Document.getElementsByClass(command.Lhs).ElementAtOrDefault(command.Index);
            }
            else if (command.FindBy == FindByOption.TypeAndValue)
            {
                element = Document.getInputsByTypeAndValue(command.Lhs).ElementAtOrDefault(command.Index);
            }
            else if (command.FindBy == FindByOption.Tag)
            {
                element = Document.getElementsByTagName(command.Lhs).item(command.Index, Type.Missing);
            }

            if (element == null)
            {
                ErrorMessage = $"Could not find element with {command.FindBy} of {command.Lhs}. {Document.url}";
            }

            return element;
        }

        /// <summary>
        /// Exceptions from the lookup or from click() are not caught here, so they leave Run with
        /// Status still Running and reach RunScript's handler.
        /// </summary>
        private bool DoClick(ScriptCommand command)
        {
            var element = GetElement(command);
            if (element != null)
            {
                element.click();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Only input elements qualify, so a match of another element type fails like a missing
        /// one, after a message box is shown. Checked is only ever set to true.
        /// </summary>
        private bool DoSetChecked(ScriptCommand command)
        {
            var element = GetElement(command) as HTMLInputElement;
            if (element != null)
            {
                element.@checked = true;
                return true;
            }
            System.Windows.Forms.MessageBox.Show("Failed to find element");
            return false;
        }
    }

    /// <summary>
    /// Running is the state left behind when a command throws out of Run.
    /// </summary>
    public enum DtcRunnerStatus
    {
        NotStarted,
        Running,
        FinishedOk,
        FinishedError
    }
}
