/*
 * Holds one parsed child-window wait: caption, match pattern, mandatory flag and the inherited
 * timeout.
 */
namespace CalmeMex.Windows.Scripting.Desktop
{
    public class WaitForChildWindowCommand : BaseScriptCommand
    {
        public string Caption { get; set; }
        public string Regex { get; set; }
        public bool Mandatory { get; set; }

        public WaitForChildWindowCommand(string rawText) : base(rawText)
        {
            // The default pattern holds a {0} placeholder; both defaults stay unless the script
            // gives regex= or mandatory= options.
            this.Regex = "^.*{0}.*$";
            this.Mandatory = true;
        }
        public override string ToString()
        {
            return string.Format("WaitForChildWindow - Caption: \"{0}\" Regex: {1} Mandatory: {2} Timeout: {3}", this.Caption, this.Regex, this.Mandatory, this.Timeout);
        }
    }
}
