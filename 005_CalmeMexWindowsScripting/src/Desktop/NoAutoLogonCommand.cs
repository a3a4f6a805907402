/*
 * A marker command with no data; its presence in Commands turns NoAutoLogon on.
 */
namespace CalmeMex.Windows.Scripting.Desktop
{
    public class NoAutoLogonCommand : BaseScriptCommand
    {
    }
}
