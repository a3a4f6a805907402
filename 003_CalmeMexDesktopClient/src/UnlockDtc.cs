/*
 * A top-most dialog that returns OK only when the typed text equals a known pass phrase. The
 * current user's pass phrase is tried first. Without one, it falls back to the logon response
 * stored offline under the name in LockedUserName. Opening the dialog records that name, so the
 * check still works after a restart.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Service.ServiceProvider;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// Unlocks the client: OK only for the user's pass phrase. A lock kept from the last run, before
    /// anyone has logged on, takes the pass phrase of the user it was set for, from their logon kept
    /// on this computer.
    /// </summary>
    public class UnlockDtc : Form
    {
        private IContainer components;
        private Label labelPrompt;
        private TextBox textBoxPassPhrase;
        private Button buttonUnlock;
        private Label labelMessage;

        public UnlockDtc()
        {
            InitializeComponent();
            Text = Settings.Default.WhiteLabelName + " is Locked";
            // The lock, saved across a restart, keeps whom it was set for.
            var context = SystemListener.MainForm?.UserContext;
            // Only a user with a pass phrase is recorded; otherwise LockedUserName keeps the name
            // stored by an earlier lock.
            if (context != null && context.HasPassPhrase)
            {
                Settings.Default.LockedUserName = context.LoginResult.UserName;
                // Saved at once, so the name is kept even if the client closes while locked.
                Settings.Default.Save();
            }
        }

        private void buttonUnlock_Click(object sender, EventArgs e)
        {
            // Null when there is no main form, because ?. makes the whole chain null.
            var passPhrase = SystemListener.MainForm?.UserContext.PassPhraseText;
            if (string.IsNullOrEmpty(passPhrase) && !string.IsNullOrEmpty(Settings.Default.LockedUserName))
            {
                // Reads the stored logon for the recorded user under the key "logon".
                passPhrase = OfflineStore.Read<LogonResponse>(Settings.Default.LockedUserName, "logon")?.PassPhraseText;
            }
            // An empty or missing pass phrase never unlocks, not even for an empty entry.
            if (!string.IsNullOrEmpty(passPhrase) && textBoxPassPhrase.Text == passPhrase)
            {
                // Setting DialogResult closes the modal dialog; a wrong entry leaves it open.
                DialogResult = DialogResult.OK;
                return;
            }
            labelMessage.Text = "That is not your pass phrase.";
            // Selecting the text lets the next attempt type straight over it.
            textBoxPassPhrase.SelectAll();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// AcceptButton makes Enter press Unlock, and the text box hides the typed characters.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            labelPrompt = new Label();
            textBoxPassPhrase = new TextBox();
            buttonUnlock = new Button();
            labelMessage = new Label();
            SuspendLayout();

            labelPrompt.Location = new Point(16, 16);
            labelPrompt.Name = "labelPrompt";
            labelPrompt.Size = new Size(368, 20);
            labelPrompt.Text = "Enter your pass phrase to unlock:";

            textBoxPassPhrase.Location = new Point(16, 42);
            textBoxPassPhrase.Name = "textBoxPassPhrase";
            textBoxPassPhrase.Size = new Size(272, 23);
            textBoxPassPhrase.UseSystemPasswordChar = true;

            buttonUnlock.Location = new Point(296, 40);
            buttonUnlock.Name = "buttonUnlock";
            buttonUnlock.Size = new Size(88, 28);
            buttonUnlock.Text = "Unlock";
            buttonUnlock.Click += buttonUnlock_Click;

            labelMessage.ForeColor = Color.Firebrick;
            labelMessage.Location = new Point(16, 76);
            labelMessage.Name = "labelMessage";
            labelMessage.Size = new Size(368, 20);

            AcceptButton = buttonUnlock;
            ClientSize = new Size(400, 108);
            Controls.AddRange(new Control[] { labelPrompt, textBoxPassPhrase, buttonUnlock, labelMessage });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "UnlockDtc";
            StartPosition = FormStartPosition.CenterParent;
            TopMost = true;
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
