/*
 * Literal markers the script parsers search for: brace tags, selector prefix characters, and entry
 * names compared after the leading brace is removed.
 */
namespace CalmeMex.Windows.Scripting
{
    public static class Tokens
    {
        /// <summary>
        /// The trailing space separates the marker from the caption.
        /// </summary>
        public const string WaitForChildWindow = "{ChildWindow ";
        public const string End = "{End}";
        /// <summary>
        /// Left open so a number can follow before the closing brace.
        /// </summary>
        public const string Wait = "{Wait";
        public const string NoAutoLogon = "{NoAutoLogon}";
        public const string Username = "{Username}";
        public const string Password = "{Password}";
        public const char FindById = '#';
        public const char FindByClass = '.';
        public const char FindByTypeAndValue = '$';
        public const char FindByTag = '~';
        public const string NoAutoLogonCommandName = "NoAutoLogon";
        public const string ReplayTimeoutCommandName = "ReplayTimeout";
        public const string BasicAuthCommandName = "BasicAuth";
    }
}
