/*
 * Starts the stub programs kept under the repository root and polls for conditions, with WaitFor
 * as the loop that the other helpers and tests share.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using CalmeMex.Windows.Native.Win32;

namespace CalmeMex.Tests
{
    /// <summary>
    /// Starts the stand-in programs of stubs/ and waits for their windows.
    /// </summary>
    internal static class TestPrograms
    {
        /// <summary>
        /// Five directory levels up from the test assembly's folder, which Stub resolves every
        /// program path against.
        /// </summary>
        public static readonly string Root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(TestPrograms).Assembly.Location), "..", "..", "..", "..", ".."));

        public static string Stub(string name)
        {
            return Path.Combine(Root, "stubs", name, "bin", "Debug", "net48", name + ".exe");
        }

        public static Process StartLoginApp(string outFile)
        {
            return Process.Start(new ProcessStartInfo("mono", $"\"{Stub("LoginApp")}\" --out \"{outFile}\"") { UseShellExecute = false });
        }

        public static IntPtr WaitForWindow(Process process)
        {
            return WaitFor(() => Win32Helper.GetProcessWindows(process.Id).FirstOrDefault(), w => w != IntPtr.Zero);
        }

        /// <summary>
        /// Probes once before looping, so a condition already met returns at once. On timeout it
        /// returns the last probed value without throwing, so callers must still check it. DoEvents
        /// keeps forms on this thread handling messages between the 100 ms polls.
        /// </summary>
        public static T WaitFor<T>(Func<T> probe, Func<T, bool> done, int milliseconds = 15000)
        {
            var watch = Stopwatch.StartNew();
            var value = probe();
            while (!done(value) && watch.ElapsedMilliseconds < milliseconds)
            {
                Thread.Sleep(100);
                System.Windows.Forms.Application.DoEvents();
                value = probe();
            }
            return value;
        }
    }
}
