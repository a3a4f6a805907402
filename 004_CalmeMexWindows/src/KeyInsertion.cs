using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Threading;
using CalmeMex.Windows.Native;
using CalmeMex.Windows.Native.Win32;

namespace CalmeMex.Windows
{
    /// <summary>
    /// Types text into other programs' windows through user32 keyboard input. The text may hold key
    /// names in braces, as desktop scripts do: {TAB}, {ENTER}, {ESC}, {BACKSPACE}, {DELETE}, the
    /// arrows, {HOME}, {END}, {PGUP}, {PGDN}, {INSERT}, {F1} to {F12}, and {{} and {}} for braces.
    /// </summary>
    public class KeyInsertion
    {
        private static readonly Dictionary<string, ushort> _keys = new Dictionary<string, ushort>(StringComparer.OrdinalIgnoreCase)
        {
            { "TAB", 0x09 }, { "ENTER", 0x0D }, { "ESC", 0x1B }, { "ESCAPE", 0x1B }, { "BACKSPACE", 0x08 }, { "BS", 0x08 }, { "BKSP", 0x08 },
            { "DELETE", 0x2E }, { "DEL", 0x2E }, { "INSERT", 0x2D }, { "INS", 0x2D }, { "HOME", 0x24 }, { "END", 0x23 },
            { "PGUP", 0x21 }, { "PGDN", 0x22 }, { "LEFT", 0x25 }, { "UP", 0x26 }, { "RIGHT", 0x27 }, { "DOWN", 0x28 }
        };

        /// <summary>
        /// Types the text into the window that was in front before this program's window.
        /// </summary>
        public KeyInsertionResultsEnum InjectTextToPreviousWindows(string text)
        {
            try
            {
                var target = FindPreviousWindow();
                if (target == IntPtr.Zero)
                {
                    return KeyInsertionResultsEnum.WindowNotFound;
                }
                Win32Helper.SetWindowAsForeground(target);
                Thread.Sleep(200);
                TypeText(text);
                return KeyInsertionResultsEnum.Ok;
            }
            catch (Exception)
            {
                return KeyInsertionResultsEnum.UnknownError;
            }
        }

        /// <summary>
        /// The nearest visible, titled window below the foreground one that another process owns.
        /// </summary>
        public static IntPtr FindPreviousWindow()
        {
            var ownProcessId = Process.GetCurrentProcess().Id;
            var window = NativeMethods.GetForegroundWindow();
            while (window != IntPtr.Zero)
            {
                window = NativeMethods.GetWindow(window, NativeMethods.GW_HWNDNEXT);
                if (window != IntPtr.Zero && NativeMethods.IsWindowVisible(window) && NativeMethods.GetWindowTextLength(window) > 0
                    && Win32Helper.GetWindowProcessId(window) != ownProcessId)
                {
                    return window;
                }
            }
            return IntPtr.Zero;
        }

        /// <summary>
        /// Types the text into the foreground window.
        /// </summary>
        public void TypeText(string text)
        {
            var inputs = new List<NativeMethods.INPUT>();
            for (var i = 0; i < text.Length; i++)
            {
                var close = text[i] == '{' ? text.IndexOf('}', i + 2) : -1;
                var name = close > 0 ? text.Substring(i + 1, close - i - 1) : null;
                if (name != null && (name == "{" || name == "}"))
                {
                    AddCharacter(inputs, name[0]);
                    i = close;
                }
                else if (name != null && TryGetKey(name, out var key))
                {
                    inputs.Add(KeyInput(key, '\0', 0));
                    inputs.Add(KeyInput(key, '\0', NativeMethods.KEYEVENTF_KEYUP));
                    i = close;
                }
                else
                {
                    AddCharacter(inputs, text[i]);
                }
            }
            if (inputs.Count > 0 && NativeMethods.SendInput((uint)inputs.Count, inputs.ToArray(), Marshal.SizeOf(typeof(NativeMethods.INPUT))) == 0)
            {
                throw new InvalidOperationException("The keys were not sent.");
            }
        }

        private static bool TryGetKey(string name, out ushort key)
        {
            if (_keys.TryGetValue(name, out key))
            {
                return true;
            }
            if (name.Length > 1 && (name[0] == 'F' || name[0] == 'f') && int.TryParse(name.Substring(1), out var number) && number >= 1 && number <= 12)
            {
                key = (ushort)(0x6F + number);
                return true;
            }
            return false;
        }

        private static void AddCharacter(List<NativeMethods.INPUT> inputs, char character)
        {
            inputs.Add(KeyInput(0, character, NativeMethods.KEYEVENTF_UNICODE));
            inputs.Add(KeyInput(0, character, NativeMethods.KEYEVENTF_UNICODE | NativeMethods.KEYEVENTF_KEYUP));
        }

        private static NativeMethods.INPUT KeyInput(ushort virtualKey, char character, uint flags)
        {
            return new NativeMethods.INPUT
            {
                type = NativeMethods.INPUT_KEYBOARD,
                u = new NativeMethods.InputUnion { ki = new NativeMethods.KEYBDINPUT { wVk = virtualKey, wScan = character, dwFlags = flags } }
            };
        }
    }
}
