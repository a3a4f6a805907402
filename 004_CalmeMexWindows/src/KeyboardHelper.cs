using System;
using System.Diagnostics;

namespace CalmeMex.Windows
{
    public static class KeyboardHelper
    {
        /// <summary>
        /// Starts the system's on-screen keyboard (osk, found on the PATH); throws when it cannot be
        /// started.
        /// </summary>
        public static void StartOSK()
        {
            if (Process.Start(new ProcessStartInfo("osk") { UseShellExecute = false }) == null)
            {
                throw new InvalidOperationException("The on-screen keyboard was not started.");
            }
        }
    }
}
