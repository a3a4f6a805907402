/*
 * Shows three-second information balloons on the main form's notification icon. Each is marshalled
 * onto the UI thread, so callers on any thread may use it.
 */
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Support
{
    /// <summary>
    /// Balloon tips on the client's notification icon.
    /// </summary>
    public static class NotifyUser
    {
        private const int TipMilliseconds = 3000;

        public static void ShowBalloonTip(MainForm mainForm, string text)
        {
            // The form's caption becomes the balloon's title.
            Show(mainForm, mainForm.Text, text);
        }

        public static void ShowAutoLoginBalloonTip(MainForm mainForm, DesktopBookmark bookmark)
        {
            Show(mainForm, "Automatic Login", $"Logging in to {bookmark.Title}");
        }

        private static void Show(MainForm mainForm, string title, string text)
        {
            // BeginInvoke needs the form's window handle to exist already, and returns without
            // waiting for the tip.
            mainForm.BeginInvoke(new MethodInvoker(() => mainForm.NotifyIcon.ShowBalloonTip(TipMilliseconds, title, text, ToolTipIcon.Info)));
        }
    }
}
