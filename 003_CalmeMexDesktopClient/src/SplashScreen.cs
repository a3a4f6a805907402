/*
 * Builds a borderless 400 by 200 form, left out of the taskbar, that shows a name in large white
 * text on blue with a fixed status line beneath it.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// Shown while the automatic logon runs.
    /// </summary>
    public class SplashScreen : Form
    {
        private IContainer components;
        private Label labelName;
        private Label labelStatus;

        public SplashScreen()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Chains to the parameterless constructor so labelName exists before its text is set.
        /// </summary>
        public SplashScreen(string whiteLabelName) : this()
        {
            labelName.Text = whiteLabelName;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            labelName = new Label();
            labelStatus = new Label();
            SuspendLayout();

            labelName.Dock = DockStyle.Fill;
            labelName.Font = new Font(Font.FontFamily, 18F, FontStyle.Bold);
            labelName.ForeColor = Color.White;
            labelName.Name = "labelName";
            labelName.TextAlign = ContentAlignment.MiddleCenter;

            labelStatus.Dock = DockStyle.Bottom;
            labelStatus.ForeColor = Color.White;
            labelStatus.Name = "labelStatus";
            labelStatus.Size = new Size(400, 40);
            labelStatus.Text = "Logging in...";
            labelStatus.TextAlign = ContentAlignment.MiddleCenter;

            BackColor = Color.FromArgb(42, 92, 154);
            ClientSize = new Size(400, 200);
            Controls.Add(labelName);
            Controls.Add(labelStatus);
            FormBorderStyle = FormBorderStyle.None;
            Name = "SplashScreen";
            ShowInTaskbar = false;
            Text = "Logging in";
            ResumeLayout(false);
        }
    }
}
