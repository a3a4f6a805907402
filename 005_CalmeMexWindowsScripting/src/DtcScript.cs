/*
 * Base for both script kinds: keeps the command list, source text, title and no-autologon flag,
 * and reports flagged commands. Derived parsers supply Parse and use the space helpers to keep
 * quoted text whole when splitting on spaces.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace CalmeMex.Windows.Scripting
{
    public abstract class DtcScript
    {
        protected string StringRepresentation;

        public abstract string Parse(string script);
        public List<BaseScriptCommand> Commands { get; set; }
        public virtual bool NoAutoLogon { get; set; }
        public string ScriptTitle { get; set; }

        public DtcScript()
        {
            Commands = new List<BaseScriptCommand>();
        }

        /// <summary>
        /// Parse is virtual and runs here before any derived constructor body, so it can rely only
        /// on state already set, such as Commands.
        /// </summary>
        public DtcScript(string scriptString) : this()
        {
            StringRepresentation = scriptString;
            Parse(scriptString);
        }

        public override string ToString()
        {
            return StringRepresentation;
        }

        public bool HasErrors { get { return Commands.Find(p => p.HasError) != null; } }

        public List<BaseScriptCommand> CommandsWithErrors { get { return Commands.FindAll(p => p.HasError); } }

        protected string UnpadSpaces(string input)
        {
            return input
                .Replace("**SPACE**", " ");

        }

        protected string PadSpaces(string input)
        {
            var output = new StringBuilder(input);
            var quotedTextEx = new Regex("\"(.*)\"", RegexOptions.IgnoreCase);
            // The pattern is greedy, so a match runs from the first quote to the last on a line.
            // Example: name="a b" becomes name="a**SPACE**b".
            for (var quoted = quotedTextEx.Match(input); quoted.Success; quoted = quoted.NextMatch())
            {
                output.Replace(quoted.Value, quoted.Value.Replace(" ", "**SPACE**"));
            }

            return output.ToString();
        }
    }
}
