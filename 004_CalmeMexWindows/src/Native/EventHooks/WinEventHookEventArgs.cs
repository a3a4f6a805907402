using System;
using System.Diagnostics;

namespace CalmeMex.Windows.Native.EventHooks
{
    public class WinEventHookEventArgs : EventArgs
    {
        public WinEventHookEventType EventType { get; set; }
        public IntPtr hWndGainingFocus { get; set; }
        public IntPtr hWndLosingFocus { get; set; }

        /// <summary>
        /// The process that owns the window gaining the focus; null when it cannot be found.
        /// </summary>
        public Process Process { get; set; }
    }
}
