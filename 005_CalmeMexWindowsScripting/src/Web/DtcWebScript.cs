/*
 * Parses a web script whose entries end at {End} and read {Command [index] selector}value. Every
 * entry except the ReplayTimeout and NoAutoLogon settings becomes a ScriptCommand in Commands, and
 * a failing entry is still added with HasError set. Parse returns a log: the entry texts joined,
 * plus details of each failure, or only the message of a failure outside the loop.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace CalmeMex.Windows.Scripting.Web
{
    public class DtcWebScript : DtcScript
    {
        public DtcWebScript()
        {
            // -1 means no timeout is set; only a ReplayTimeout entry with an integer value changes
            // it.
            TimeOutInSeconds = -1;
        }

        /// <summary>
        /// Chains to the parameterless constructor, so the base constructor that also calls Parse
        /// is not used and each entry is parsed once.
        /// </summary>
        public DtcWebScript(string textScript) : this()
        {
            StringRepresentation = textScript;
            Parse(textScript);
        }

        public DtcWebScript(string textScript, string title) : this(textScript)
        {
            ScriptTitle = title;
        }

        public int TimeOutInSeconds { get; set; }

        public override string Parse(string script)
        {
            this.StringRepresentation = script;

            string logText = string.Empty;
            try
            {
                var entries = script.Split(new string[] { "{End}" }, StringSplitOptions.RemoveEmptyEntries);
                var parts = new string[0];
                foreach (var entry in entries)
                {
                    ScriptCommand oScriptCommand = new ScriptCommand(entry);
                    try
                    {
                        Int32 index = 0;
                        // "{SetField 2 #user}bob" gives "{SetField 2 #user" and "bob". A value
                        // with its own '}' is cut there, and only the part before it is used.
                        parts = entry.Trim().Split('}');

                        foreach (var part in parts)
                        {
                            logText += part;
                        }

                        // An entry with no '}' has one part, so this throws and the entry is
                        // flagged.
                        string value = parts[1];
                        string[] lhs = parts[0].Split(' ');
                        string lhsFindBy = string.Empty;

                        // One header word is the command alone, two add a selector, three add an
                        // index before the selector; more throw.
                        switch (lhs.Length)
                        {
                            case 1:
                                break;

                            case 2:
                                lhsFindBy = lhs[1];
                                break;

                            case 3:
                                lhsFindBy = lhs[2];

                                if (Int32.TryParse(lhs[1], out index) == false)
                                {
                                    throw new ArgumentOutOfRangeException("Integer value exp");
                                }

                                break;

                            default:
                                throw new ArgumentOutOfRangeException("Too many arguments");
                        }



                        var command = lhs[0].Trim().TrimStart('{');

                        if (command == Tokens.ReplayTimeoutCommandName)
                        {
                            if (int.TryParse(value, out Int32 timeout))
                                TimeOutInSeconds = timeout;
                            // A setting, not a command: the entries after it are still parsed.
                            continue;
                        }
                        else if (command == Tokens.NoAutoLogonCommandName)
                        {
                            NoAutoLogon = true;
                            continue;
                        }
                        else
                        {


                            // Enum.Parse is case-sensitive here, so an unknown or differently
                            // cased name throws and the entry is flagged.
                            oScriptCommand.Type = (CommandType)Enum.Parse(typeof(CommandType), command);
                            if (oScriptCommand.Type == CommandType.BasicAuth)
                            {
                                // BasicAuth has no selector; Lhs stores "Basic " followed by the
                                // base64 of the value's UTF-8 bytes.
                                oScriptCommand.Lhs = string.Format("Basic {0}", Convert.ToBase64String(Encoding.UTF8.GetBytes(value)));
                            }
                            else
                            {
                                FindByOption option;
                                bool trimFirstChar = true;
                                // A header with only the command name leaves the selector empty,
                                // so indexing its first character throws and that command is
                                // flagged.
                                switch (lhsFindBy[0])
                                {
                                    case Tokens.FindById:
                                        option = FindByOption.Id;
                                        break;
                                    case Tokens.FindByClass:
                                        option = FindByOption.Class;
                                        break;
                                    case Tokens.FindByTypeAndValue:
                                        option = FindByOption.TypeAndValue;
                                        break;
                                    case Tokens.FindByTag:
                                        option = FindByOption.Tag;
                                        break;
                                    default:
                                        option = FindByOption.Name;
                                        trimFirstChar = false;
                                        break;
                                }

                                if (trimFirstChar)
                                    lhsFindBy = lhsFindBy.Remove(0, 1);

                                oScriptCommand.Lhs = lhsFindBy;
                                oScriptCommand.FindBy = option;
                                oScriptCommand.Rhs = value;
                                // For the example above: FindBy Id, Lhs "user", Rhs "bob", Index
                                // 2. Index stays 0 when no index is given.
                                oScriptCommand.Index = index;
                            }
                        }
                    }
                    catch (Exception exception)
                    {
                        // Only HasError is set; the exception text goes to the returned log, not
                        // to ErrorText.
                        oScriptCommand.HasError = true;
                        logText += string.Format("\nparts length: {0}", parts.Length);
                        logText += string.Format("\nException: {0} : {1}", exception.Message, exception.StackTrace);
                    }

                    Commands.Add(oScriptCommand);
                }
            }
            catch (Exception e)
            {
                // This assignment discards the log built so far.
                logText = string.Format("Parse error {0} : {1}", e.Message, e.StackTrace);
            }


            return logText;
        }
    }
}
