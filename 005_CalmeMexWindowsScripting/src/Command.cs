/*
 * Web script command: besides the shared base fields it holds the command type, how the target is
 * found, left and right operands and an index, plus the enums those fields take.
 */
using System;

namespace CalmeMex.Windows.Scripting
{
    public class ScriptCommand : BaseScriptCommand
    {
        public CommandType Type { get; set; }
        public FindByOption FindBy { get; set; }
        public string Lhs { get; set; }
        public string Rhs { get; set; }
        public int Index { get; set; }

        public ScriptCommand(string rawText) : base(rawText)
        {
        }


        public override string ToString()
        {
            return string.Format("{0} LHS: {1} FindBy: {2}  RHS: {3}", Type, Lhs, FindBy, Rhs);
        }
    }

    public enum CommandType { SetField, DoClick, SetChecked, BasicAuth }

    public enum FindByOption { Id, Name, Class, TypeAndValue, Tag };
}
