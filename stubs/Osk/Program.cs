// Stand-in for Windows' on-screen keyboard (osk.exe), which does not exist here: a plain window of
// that name, so that starting and ending the keyboard can be seen.
using System;
using System.Windows.Forms;

namespace Osk
{
    public static class Program
    {
        [STAThread]
        public static void Main()
        {
            Application.Run(new Form
            {
                Text = "On-Screen Keyboard",
                Width = 480,
                Height = 160,
                Controls = { new Label { Dock = DockStyle.Fill, Text = "On-screen keyboard (stand-in)", TextAlign = System.Drawing.ContentAlignment.MiddleCenter } }
            });
        }
    }
}
