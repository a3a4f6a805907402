/*
 * Shows a top-most, non-modal "please wait" window with a marquee bar. The caller creates it with
 * a message, calls ShowAndCentreOnApplication, runs its work and then closes the dialog itself.
 * Nothing in the dialog ends the work or closes itself.
 */
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// A "please wait" window over the main window while work runs; the caller closes it.
    /// </summary>
    public class BusyDialog : Form
    {
        private IContainer components;
        private Label labelMessage;
        private ProgressBar progressBar;

        public BusyDialog()
        {
            InitializeComponent();
        }

        public BusyDialog(string message) : this()
        {
            labelMessage.Text = message;
        }

        /// <summary>
        /// Shows the dialog without blocking, in the middle of the main window.
        /// </summary>
        public void ShowAndCentreOnApplication()
        {
            // Takes the first open MainForm, if there is one, as the owner.
            var owner = Application.OpenForms.OfType<MainForm>().FirstOrDefault();
            if (owner != null && owner.Visible)
            {
                StartPosition = FormStartPosition.Manual;
                // Integer centring: an owner at Left 100 with Width 800 and a dialog 336 wide
                // gives 100 + 464 / 2 = 332.
                Location = new Point(owner.Left + (owner.Width - Width) / 2, owner.Top + (owner.Height - Height) / 2);
                Show(owner);
            }
            else
            {
                // With no visible main window, the dialog has no owner and is centred on the
                // screen instead.
                StartPosition = FormStartPosition.CenterScreen;
                Show();
            }
            // Lets the dialog paint now, before the caller's work holds up the UI thread.
            Application.DoEvents();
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
            labelMessage = new Label();
            progressBar = new ProgressBar();
            SuspendLayout();

            labelMessage.Location = new Point(16, 16);
            labelMessage.Name = "labelMessage";
            labelMessage.Size = new Size(288, 24);
            labelMessage.TextAlign = ContentAlignment.MiddleCenter;

            progressBar.Location = new Point(16, 48);
            progressBar.MarqueeAnimationSpeed = 30;
            progressBar.Name = "progressBar";
            progressBar.Size = new Size(288, 18);
            progressBar.Style = ProgressBarStyle.Marquee;

            ClientSize = new Size(320, 84);
            ControlBox = false;
            Controls.Add(labelMessage);
            Controls.Add(progressBar);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Name = "BusyDialog";
            ShowInTaskbar = false;
            Text = "Please Wait";
            TopMost = true;
            ResumeLayout(false);
        }
    }
}
