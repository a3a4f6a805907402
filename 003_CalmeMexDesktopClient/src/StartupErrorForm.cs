/*
 * Shows the main form's last login result and its comments, refreshed each time the page becomes
 * visible. Its button hides the page and starts the login again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// The page shown in the main window when logging on failed: the result and its comments.
    /// </summary>
    public class StartupErrorForm : Form
    {
        private readonly MainForm _mainForm;
        private IContainer components;
        private Label labelResult;
        private Label labelComments;
        private Button buttonRetry;

        public StartupErrorForm()
        {
            InitializeComponent();
        }

        public StartupErrorForm(MainForm mainForm) : this()
        {
            _mainForm = mainForm;
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            // Filled on every show rather than once, so a page reused after a later failure shows
            // that failure's result.
            if (Visible && _mainForm != null)
            {
                var result = _mainForm.UserContext.LoginResult;
                labelResult.Text = result.Result;
                // Each comment is placed on its own line.
                labelComments.Text = string.Join(Environment.NewLine, result.Comments);
            }
        }

        private async void buttonRetry_Click(object sender, EventArgs e)
        {
            // Hidden, not closed: the main form shows this page again on the next failure.
            Hide();
            // The new login runs while this page is hidden; the main form decides what to show
            // when it ends.
            await _mainForm.StartLoginProcessAsync();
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
            labelResult = new Label();
            labelComments = new Label();
            buttonRetry = new Button();
            SuspendLayout();

            labelResult.Font = new Font(Font.FontFamily, 12F, FontStyle.Bold);
            labelResult.ForeColor = Color.Firebrick;
            labelResult.Location = new Point(40, 40);
            labelResult.Name = "labelResult";
            labelResult.Size = new Size(600, 48);

            labelComments.Location = new Point(40, 96);
            labelComments.Name = "labelComments";
            labelComments.Size = new Size(600, 80);

            buttonRetry.Location = new Point(40, 184);
            buttonRetry.Name = "buttonRetry";
            buttonRetry.Size = new Size(120, 30);
            buttonRetry.Text = "Try Again";
            buttonRetry.Click += buttonRetry_Click;

            ClientSize = new Size(700, 260);
            Controls.AddRange(new Control[] { labelResult, labelComments, buttonRetry });
            Name = "StartupErrorForm";
            Text = "Startup Error";
            ResumeLayout(false);
        }
    }
}
