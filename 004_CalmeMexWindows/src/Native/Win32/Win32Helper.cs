using System;
using System.Collections.Generic;
using System.Text;

namespace CalmeMex.Windows.Native.Win32
{
    /// <summary>
    /// Window and session functions of user32 for the desktop client.
    /// </summary>
    public static class Win32Helper
    {
        public static void LockWorkStation()
        {
            NativeMethods.LockWorkStation();
        }

        public static void SetWindowAsForeground(IntPtr hWnd)
        {
            NativeMethods.SetForegroundWindow(hWnd);
        }

        public static string GetWindowText(IntPtr hWnd)
        {
            var text = new StringBuilder(NativeMethods.GetWindowTextLength(hWnd) + 1);
            NativeMethods.GetWindowText(hWnd, text, text.Capacity);
            return text.ToString();
        }

        public static int GetWindowProcessId(IntPtr hWnd)
        {
            NativeMethods.GetWindowThreadProcessId(hWnd, out var processId);
            return (int)processId;
        }

        /// <summary>
        /// The visible top-level windows of a process, from the front.
        /// </summary>
        public static List<IntPtr> GetProcessWindows(int processId)
        {
            var windows = new List<IntPtr>();
            NativeMethods.EnumWindows((hWnd, lParam) =>
            {
                if (NativeMethods.IsWindowVisible(hWnd) && GetWindowProcessId(hWnd) == processId)
                {
                    windows.Add(hWnd);
                }
                return true;
            }, IntPtr.Zero);
            return windows;
        }
    }
}
