/*
 * Shared fields for every script command: the source text, an error flag with its message, and a
 * timeout.
 */
namespace CalmeMex.Windows.Scripting
{
    public class BaseScriptCommand
    {
        public bool HasError { get; set; }
        public string ErrorText { get; set; }
        public string RawText { get; set; }
        public int Timeout { get; set; }

        public BaseScriptCommand()
        {
            // Default timeout, kept unless a parser sets one.
            Timeout = 2000;
        }

        public BaseScriptCommand(string rawText) : this()
        {
            this.RawText = rawText;
        }
    }
}
