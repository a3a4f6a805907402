/*
 * Event arguments that carry a Url and a Script string.
 */
using System;

namespace CalmeMex.Windows.Scripting
{
    public class WebTemplateAddedEventArgs : System.EventArgs
    {
        public string Url { get; set; }
        public string Script { get; set; }
    }
}
