/*
 * Turns one desktop script segment into key text plus an optional wait read from a {Wait n} tag.
 */
using System;
using System.Text.RegularExpressions;

namespace CalmeMex.Windows.Scripting.Desktop
{
    /// <summary>
    /// Represents the built-in commands for a <see cref="DtcDesktopScript"/>
    /// </summary>
    public class TextCommand : BaseScriptCommand
    {
        public string KeyScript { get; set; }
        public bool HasWait { get; set; }
        public int WaitPeriodMs { get; set; }

        public TextCommand(string rawText) : base(rawText)
        {
            this.KeyScript = rawText;

            // Greedy match from the first {wait to the last '}'. Example: "abc{Wait 500}" gives
            // group 500, so WaitPeriodMs is 500 and KeyScript is "abc".
            var waitCommand = Regex.Match(rawText, @"\{wait.*\}", RegexOptions.IgnoreCase).Value;
            this.HasWait = !string.IsNullOrWhiteSpace(waitCommand);

            if (this.HasWait)
            {
                var waitNumberValue = Regex.Match(waitCommand,@"\{wait( *)([0-9]*)(\})",RegexOptions.IgnoreCase).Groups[2].Value;
                var parsed = int.TryParse(waitNumberValue, out int number);
                // A tag with no digits, such as {Wait}, falls back to 200.
                this.WaitPeriodMs = parsed ? number : 200;

                this.KeyScript = rawText.Replace(waitCommand, "");
            }

            // An empty segment with no wait is flagged.
            if (!this.HasWait && string.IsNullOrEmpty(this.KeyScript))
            {
                this.HasError = true;
                this.ErrorText = "Unknown command";
            }
        }
    }
}
