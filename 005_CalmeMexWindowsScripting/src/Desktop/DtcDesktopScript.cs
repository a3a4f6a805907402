/*
 * Parses a desktop script into an ordered list of commands. Parse normalizes the casing of wait
 * and no-autologon tokens, turns any no-autologon token into one marker command, and cuts the text
 * into segments at each end token. The segments sit in a private list that SortOutWaits rewrites
 * so each wait tag closes its own segment. ProcessWaitForChild then turns every segment into a
 * text command, a child-window wait command, or both, in script order, so the two helpers must run
 * in that order after Parse fills the list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace CalmeMex.Windows.Scripting.Desktop
{
    /// <summary>
    /// Represents a typed text dtc desktop script
    /// </summary>
    public class DtcDesktopScript : DtcScript
    {
        /// <summary>
        /// True when Parse added at least one NoAutoLogonCommand to Commands.
        /// </summary>
        public override bool NoAutoLogon
        {
            get { return Commands.Any(p => p.GetType() == typeof(NoAutoLogonCommand)); }
        }

        public DtcDesktopScript()
        {

        }

        public DtcDesktopScript(string scriptString) : base(scriptString)
        {
        }


        private List<string> _splitList;

        /// <summary>
        /// Commands are appended, not replaced, so parsing twice on one instance adds a second set.
        /// The returned string carries no parse result.
        /// </summary>
        public override string Parse(string script)
        {
            var output = script;

            // The later splits compare text case-sensitively, so {wait, {WAIT and the like are
            // rewritten to the exact {Wait form first.
            output = Regex.Replace(output, @"(\{Wait)", "{Wait", RegexOptions.IgnoreCase);

            output = Regex.Replace(output, @"(\{NoAutoLogon\})", "{NoAutoLogon}", RegexOptions.IgnoreCase);

            if (output.Contains(Tokens.NoAutoLogon))
            {
                output = output.Replace(Tokens.NoAutoLogon, "");
                var noAutoLogonCommand = new NoAutoLogonCommand();
                Commands.Add(noAutoLogonCommand);
            }

            _splitList = output.Split(new string[] { Tokens.End }, StringSplitOptions.RemoveEmptyEntries).ToList();
            SortOutWaits();
            ProcessWaitForChild();
            return "Is this return needed anymore?";
        }

        private void ProcessWaitForChild()
        {
            foreach (var line in _splitList)
            {
                // Text before the marker becomes a text command; the text after it holds the
                // caption and options.
                var splitWindowText = line.Split(new[] { Tokens.WaitForChildWindow }, StringSplitOptions.None);
                // A line that starts with the marker gives an empty first piece, which adds no
                // text command.
                if (splitWindowText.Count() == 1 || !string.IsNullOrEmpty(splitWindowText[0]))
                {
                    var textCommand = new TextCommand(splitWindowText[0]);
                    Commands.Add(textCommand);
                    if (splitWindowText.Count() == 1)
                    {
                        continue;
                    }
                }

                var windowText = splitWindowText[1];
                // The command is in Commands before its options are read, so a failure below
                // leaves it there flagged.
                var waitForChildCommand = new WaitForChildWindowCommand(windowText);
                Commands.Add(waitForChildCommand);
                try
                {
                    // Example: "Save As} timeout=5000" gives caption "Save As" and the remaining
                    // text " timeout=5000".
                    splitWindowText = windowText.Split(new[] { '}' }, 2, StringSplitOptions.None);
                    waitForChildCommand.Caption = splitWindowText[0];

                    if (splitWindowText.Count() > 1)
                    {
                        //padded means that the original space char " " has been changed to something else to make parsing easier
                        var paddedRemainingText = PadSpaces(splitWindowText[1]);

                        // Split all the remaining parameters with a space delimiter. 
                        var partList = paddedRemainingText.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                        foreach (var part in partList)
                        {
                            // Now split the key/value pairs
                            var keywordValuePair = part.Split(new[] { '=' }, 2);

                            // Keys match in any casing. A known key with no '=' has no second
                            // element, so reading its value throws and the catch below records the
                            // message.
                            switch (keywordValuePair[0].ToLowerInvariant())
                            {
                                case "regex":
                                    // Spaces are restored and the first and last characters, the
                                    // quotes, are cut off, so regex="a b" yields a b.
                                    waitForChildCommand.Regex = UnpadSpaces(keywordValuePair[1]).Substring(1);
                                    waitForChildCommand.Regex = waitForChildCommand.Regex.Substring(0, waitForChildCommand.Regex.Length - 1);
                                    break;
                                case "mandatory":
                                    waitForChildCommand.Mandatory = bool.Parse(keywordValuePair[1]);
                                    break;
                                case "timeout":
                                    waitForChildCommand.Timeout = int.Parse(keywordValuePair[1]);
                                    break;
                                default:
                                    // An unknown key marks the error, but the loop still reads the
                                    // remaining options.
                                    waitForChildCommand.ErrorText = string.Format("Unexpected option '{0}'", keywordValuePair[0]);
                                    waitForChildCommand.HasError = true;
                                    break;
                            }
                        }
                    }
                }
                catch (Exception exception)
                {
                    waitForChildCommand.HasError = true;
                    waitForChildCommand.ErrorText = exception.Message;
                }
            }
        }

        private void SortOutWaits()
        {
            var newSplitList = new List<string>();
            foreach (var split in _splitList)
            {
                // Example: "abc{Wait 500}def" splits into "abc" and " 500}def"; the loop moves
                // "{Wait" and " 500}" back onto the first piece, giving "abc{Wait 500}" and "def"
                // as separate segments.
                var secondSplit = split.Split(new string[] { Tokens.Wait }, StringSplitOptions.None);

                if (secondSplit.Count() > 1)
                {
                    for (int i = 0; i < secondSplit.Count(); i++)
                    {

                        if (i < (secondSplit.Count() - 1))
                        {
                            secondSplit[i] += Tokens.Wait;
                            // If the tag has no closing brace, IndexOf gives -1, so nothing is
                            // moved and the piece ends in a bare {Wait.
                            var posOfEndOfWaitTag = secondSplit[i + 1].IndexOf('}');

                            secondSplit[i] += secondSplit[i + 1].Substring(0, posOfEndOfWaitTag + 1);
                            secondSplit[i + 1] = secondSplit[i + 1].Remove(0, posOfEndOfWaitTag + 1);
                        }

                        // A segment that starts with a wait tag leaves an empty first piece, and a
                        // tag at the end leaves an empty last one; both are skipped.
                        if (!string.IsNullOrEmpty(secondSplit[i]))
                            newSplitList.Add(secondSplit[i]);

                    }
                }
                else
                {
                    newSplitList.Add(split);
                }
            }

            _splitList.Clear();
            _splitList.AddRange(newSplitList);
            newSplitList.Clear();
        }


    }
}
