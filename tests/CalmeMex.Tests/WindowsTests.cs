using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Windows;
using CalmeMex.Windows.Controls;
using CalmeMex.Windows.Native.EventHooks;
using CalmeMex.Windows.Native.Win32;
using CalmeMex.Windows.Properties;
using Xunit;

namespace CalmeMex.Tests
{
    [Collection("Desktop")]
    public class TextBoxSecureTests
    {
        [Fact]
        public void ShowTextButtonTogglesTheMaskAndTheEye()
        {
            using (var box = new TextBoxSecure { Text = "secret" })
            {
                box.ButtonEditChildShowText.PerformClick();
                Assert.True(box.TextBox.UseSystemPasswordChar);
                Assert.Same(Resources.eyeOpen_16, box.ButtonEditChildShowText.Image);

                box.ButtonEditChildShowText.PerformClick();
                Assert.False(box.TextBox.UseSystemPasswordChar);
                Assert.Equal('\0', box.TextBox.PasswordChar);
                Assert.Same(Resources.eyeClosed_16, box.ButtonEditChildShowText.Image);
            }
        }

        [Fact]
        public void KeyboardButtonStartsAndEndsTheOnScreenKeyboard()
        {
            var path = Environment.GetEnvironmentVariable("PATH");
            Environment.SetEnvironmentVariable("PATH", Path.Combine(TestPrograms.Root, "stubs", "Osk") + Path.PathSeparator + path);
            try
            {
                using (var box = new TextBoxSecure())
                {
                    box.ButtonEditChildShowOsk.PerformClick();
                    Assert.NotEmpty(TestPrograms.WaitFor(() => Process.GetProcessesByName("Osk"), p => p.Length > 0));

                    box.ButtonEditChildShowOsk.PerformClick();
                    Assert.Empty(TestPrograms.WaitFor(() => Process.GetProcessesByName("Osk"), p => p.Length == 0));
                }
            }
            finally
            {
                Environment.SetEnvironmentVariable("PATH", path);
            }
        }
    }

    [Collection("Desktop")]
    public class KeyInsertionTests
    {
        [Fact]
        public void TypesAScriptIntoTheWindowUsedBefore()
        {
            var outFile = Path.GetTempFileName();
            using (var loginApp = TestPrograms.StartLoginApp(outFile))
            using (var form = new Form { Text = "Key insertion test" })
            {
                try
                {
                    TestPrograms.WaitForWindow(loginApp);
                    form.Show();
                    var own = TestPrograms.WaitFor(() => Win32Helper.GetProcessWindows(Process.GetCurrentProcess().Id).FirstOrDefault(), w => w != IntPtr.Zero);
                    Win32Helper.SetWindowAsForeground(own);

                    var result = new KeyInsertion().InjectTextToPreviousWindows("alice{TAB}s{{}cret}{ENTER}");

                    Assert.Equal(KeyInsertionResultsEnum.Ok, result);
                    Assert.Equal("user=alice;password=s{cret}", TestPrograms.WaitFor(() => File.ReadAllText(outFile).Trim(), text => text.Length > 0));
                }
                finally
                {
                    loginApp.Kill();
                    File.Delete(outFile);
                }
            }
        }

        [Fact]
        public void ReportsWindowNotFoundWhenNoOtherProgramHasAWindow()
        {
            using (var form = new Form { Text = "Key insertion test" })
            {
                form.Show();
                var own = TestPrograms.WaitFor(() => Win32Helper.GetProcessWindows(Process.GetCurrentProcess().Id).FirstOrDefault(), w => w != IntPtr.Zero);
                Win32Helper.SetWindowAsForeground(own);
                // Programs that earlier tests ended may take a moment to lose their windows.
                TestPrograms.WaitFor(KeyInsertion.FindPreviousWindow, w => w == IntPtr.Zero);

                Assert.Equal(KeyInsertionResultsEnum.WindowNotFound, new KeyInsertion().InjectTextToPreviousWindows("alice"));
            }
        }
    }

    [Collection("Desktop")]
    public class HookManagerTests
    {
        [Fact]
        public void ReportsAForegroundChangeWithItsProcess()
        {
            var outFile = Path.GetTempFileName();
            using (var loginApp = TestPrograms.StartLoginApp(outFile))
            {
                WinEventHookEventArgs reported = null;
                EventHandler<WinEventHookEventArgs> handler = (sender, e) =>
                {
                    if (e.Process?.Id == loginApp.Id)
                    {
                        reported = e;
                    }
                };
                HookManager.OnWinHookEvent += handler;
                try
                {
                    var window = TestPrograms.WaitForWindow(loginApp);
                    Win32Helper.SetWindowAsForeground(window);

                    TestPrograms.WaitFor(() => reported, r => r != null);

                    Assert.NotNull(reported);
                    Assert.Equal(WinEventHookEventType.EVENT_SYSTEM_FOREGROUND, reported.EventType);
                    Assert.Equal(window, reported.hWndGainingFocus);
                    Assert.Equal("Login App", Win32Helper.GetWindowText(window));
                }
                finally
                {
                    HookManager.OnWinHookEvent -= handler;
                    loginApp.Kill();
                    File.Delete(outFile);
                }
            }
        }
    }
}
