/*
 * Takes a user name and password and logs on through the services MainForm holds. A click checks
 * the fields, disables the button and awaits LogonAsync, which sets a password logon provider,
 * builds a new bookmark service, runs the logon and reads the result from the shared user context.
 * On success, or offline with a known user, it copies the user's key material into the static
 * bookmark encryption settings, clears the password, hides the page and hands over to MainForm.
 * Otherwise it shows the result text and stays.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Threading.Tasks;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Handlers;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Desktop.Service;
using CalmeMex.Desktop.Service.BusinessObjects;
using CalmeMex.Desktop.Service.ServiceProvider;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.Enumerations;
using CalmeMex.Model.Common.Extensions;
using log4net;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// The manual logon page, shown in the main window: user name and password.
    /// </summary>
    public class LoginForm : Form
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Holds the logon service, user context and bookmark service this page works with; only
        /// the second constructor sets it.
        /// </summary>
        private readonly MainForm _mainForm;

        private IContainer components;
        private Label labelTitle;
        private Label labelUserName;
        private TextBox textBoxUserName;
        private Label labelPassword;
        private TextBox textBoxPassword;
        private Button buttonLogin;
        private Label labelMessage;

        public LoginForm()
        {
            InitializeComponent();
        }

        public LoginForm(MainForm mainForm) : this()
        {
            _mainForm = mainForm;
            labelTitle.Text = "Log in to " + Settings.Default.WhiteLabelName;
        }

        /// <summary>
        /// The program that was waiting for a login when this page opened, if any.
        /// </summary>
        public BookmarkedApplication BookmarkToProcess { get; set; }

        private async void buttonLogin_Click(object sender, EventArgs e)
        {
            // The user name needs non-space text, while the password only needs to be non-empty,
            // so a password of spaces passes and is sent untrimmed.
            if (string.IsNullOrWhiteSpace(textBoxUserName.Text) || string.IsNullOrEmpty(textBoxPassword.Text))
            {
                ShowMessage("Please enter your user name and password.");
                return;
            }
            // The finally block enables the button again whether the logon succeeds, is refused or
            // throws.
            buttonLogin.Enabled = false;
            ShowMessage("Logging in...");
            try
            {
                await LogonAsync(textBoxUserName.Text.Trim(), textBoxPassword.Text);
            }
            finally
            {
                buttonLogin.Enabled = true;
            }
        }

        /// <summary>
        /// Logs on as the automatic logon does, then opens the vault; a refusal stays on this page.
        /// </summary>
        private async Task LogonAsync(string userName, string password)
        {
            var logonService = _mainForm.LogonService;
            logonService.Provider = new UserPasswordLogonProvider(userName, password);
            // A new bookmark service is built on every attempt; when MainForm rejects it, the
            // method returns before logging on and this page adds no message of its own.
            _mainForm.BookmarkService = new BookmarkService(_mainForm.UserContext, Settings.Default.BookmarkProviderType, Settings.Default.ReadOnlyIfCacheLoad);
            if (!_mainForm.ValidateBookmarkService())
            {
                return;
            }
            // Logon type and service address go into the shared context before the logon call.
            logonService.UserContext.LogonType = AdDesktopLogonType.UserPassword;
            logonService.UserContext.ServiceUri = Settings.Default.MimevelServiceURI;

            await logonService.LogonAsync(SystemListener.Online);
            var result = _mainForm.UserContext.LoginResult;
            log.Debug("Manual logon result: " + result.Result);
            // An offline logon still counts when there is no web connectivity but a user name came
            // back; an unsuccessful result with no connectivity and UserName "x" goes on, while
            // the same result with UserName null shows the message.
            var offline = !result.HasWebConnectivity && result.UserName != null;
            if (!result.Successful && !offline)
            {
                ShowMessage(result.Result);
                return;
            }

            if (result.Successful)
            {
                // Only an online success is audited; Forget lets the audit run unawaited, so the
                // logon does not wait for it.
                _mainForm.BookmarkService.AuditLoginActionAsync(_mainForm.UserContext, AuditAction.UserLoginAction, "Desktop Client Login").Forget();
            }
            // Copied from the user context before MainForm continues; decryption and encryption
            // are both set to the Advanced type.
            BookmarkEncryptionHelper.PartySaltByteArray = _mainForm.UserContext.PartySaltByteArray;
            BookmarkEncryptionHelper.PassPhraseText = _mainForm.UserContext.PassPhraseText;
            BookmarkEncryptionHelper.PersonAesKeyBase64 = _mainForm.UserContext.PersonAesKeyBase64;
            BookmarkEncryptionHelper.DecryptUsing = BookmarkEncryptionType.Advanced;
            BookmarkEncryptionHelper.EncryptUsing = BookmarkEncryptionType.Advanced;
            // Clearing the password means the hidden page starts empty when shown again.
            textBoxPassword.Text = string.Empty;
            ShowMessage(string.Empty);
            // Hidden, not closed: MainForm keeps this page and shows it again for the next logon.
            Hide();
            // Awaited last, after the page is already hidden.
            await _mainForm.UserLoggedInSuccessfullyAsync(true);
        }

        /// <summary>
        /// Mono stacks no hidden window, so the page takes its place in front (MainForm brings it
        /// there) once shown.
        /// </summary>
        protected override void SetVisibleCore(bool value)
        {
            // The base call shows the window first, so the z-order update acts on a visible
            // window.
            base.SetVisibleCore(value);
            if (value)
            {
                UpdateZOrder();
            }
        }

        private void ShowMessage(string message)
        {
            labelMessage.Text = message;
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
            labelTitle = new Label();
            labelUserName = new Label();
            textBoxUserName = new TextBox();
            labelPassword = new Label();
            textBoxPassword = new TextBox();
            buttonLogin = new Button();
            labelMessage = new Label();
            SuspendLayout();

            labelTitle.Font = new Font(Font.FontFamily, 14F, FontStyle.Bold);
            labelTitle.Location = new Point(40, 40);
            labelTitle.Name = "labelTitle";
            labelTitle.Size = new Size(420, 32);

            labelUserName.Location = new Point(40, 96);
            labelUserName.Name = "labelUserName";
            labelUserName.Size = new Size(100, 23);
            labelUserName.Text = "User name";

            textBoxUserName.Location = new Point(150, 93);
            textBoxUserName.Name = "textBoxUserName";
            textBoxUserName.Size = new Size(240, 23);
            textBoxUserName.TabIndex = 0;

            labelPassword.Location = new Point(40, 132);
            labelPassword.Name = "labelPassword";
            labelPassword.Size = new Size(100, 23);
            labelPassword.Text = "Password";

            textBoxPassword.Location = new Point(150, 129);
            textBoxPassword.Name = "textBoxPassword";
            textBoxPassword.Size = new Size(240, 23);
            textBoxPassword.TabIndex = 1;
            textBoxPassword.UseSystemPasswordChar = true;

            buttonLogin.Location = new Point(150, 170);
            buttonLogin.Name = "buttonLogin";
            buttonLogin.Size = new Size(120, 30);
            buttonLogin.TabIndex = 2;
            buttonLogin.Text = "Log In";
            buttonLogin.Click += buttonLogin_Click;

            labelMessage.ForeColor = Color.Firebrick;
            labelMessage.Location = new Point(40, 216);
            labelMessage.Name = "labelMessage";
            labelMessage.Size = new Size(500, 48);

            AcceptButton = buttonLogin;
            ClientSize = new Size(600, 300);
            Controls.AddRange(new Control[] { labelTitle, labelUserName, textBoxUserName, labelPassword, textBoxPassword, buttonLogin, labelMessage });
            Name = "LoginForm";
            Text = "Log In";
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
