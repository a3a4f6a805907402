/*
 * A dialog where the user edits a password policy and gets a password generated from it. Each
 * policy edit in the embedded editor raises DataModified, and the manual button does the same,
 * running Generate. Generate asks PasswordGenerator for a password and shows it in the text box.
 * "Use this Password" closes with OK and "Close" with Cancel, after which the caller reads
 * GeneratedPassword.
 */
using DevExpress.XtraEditors;
using CalmeMex.Desktop.Service.Helpers;
using CalmeMex.Model.Common;
using CalmeMex.Model.Common.Models;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client.Controls
{
    public class PasswordGeneratorForm : Form
    {
        private IContainer components;
        private PasswordPolicyEditor passwordPolicyEditor1;
        private TextEdit textEditPassword;
        private SimpleButton simpleButtonClipboard;
        private SimpleButton simpleButtonClose;
        private SimpleButton simpleButtonUsePwd;
        private Button buttonGenerate;

        /// <summary>
        /// Holds no copy of its own: it reads and writes the embedded editor's policy, so assigning
        /// it rebinds that editor.
        /// </summary>
        public PasswordPolicy PasswordPolicy
        {
            get { return passwordPolicyEditor1.PasswordPolicy; }
            set { passwordPolicyEditor1.PasswordPolicy = value; }
        }
        /// <summary>
        /// Set only by Generate; typing in the text box does not change it.
        /// </summary>
        public string GeneratedPassword { get; private set; }

        public PasswordGeneratorForm()
        {
            InitializeComponent();
            // Assigned after InitializeComponent because the editor must exist first. The defaults
            // are a 15-character maximum with all four character sets required.
            PasswordPolicy = new PasswordPolicy()
            {
                MaximumNumberCharacters = 15,
                RequireLowercaseAlphabetic = true,
                RequireNumeric = true,
                RequireSpecial = true,
                RequireUppercaseAlphabetic = true
            };
        }

        private void simpleButtonClipboard_Click(object sender, EventArgs e)
        {
            // Copies what the text box shows, which may differ from GeneratedPassword if the user
            // edited it.
            Clipboard.SetText(textEditPassword.Text);
        }

        private void simpleButtonClose_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
        }

        /// <summary>
        /// Regenerates on every policy change so the shown password follows the current settings.
        /// </summary>
        private void passwordPolicyEditor1_DataModified(object sender, EventArgs e)
        {
            Generate();
        }

        private void Generate()
        {
            GeneratedPassword = PasswordGenerator.GeneratePassword(PasswordPolicy);
            textEditPassword.Text = GeneratedPassword;
        }

        private void buttonGenerate_Click(object sender, EventArgs e)
        {
            Generate();
        }

        private void simpleButtonUsePwd_Click(object sender, EventArgs e)
        {
            // OK tells the caller to take GeneratedPassword.
            DialogResult = DialogResult.OK;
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
            ComponentResourceManager resources = new ComponentResourceManager(typeof(PasswordGeneratorForm));
            textEditPassword = new TextEdit();
            simpleButtonClipboard = new SimpleButton();
            simpleButtonClose = new SimpleButton();
            simpleButtonUsePwd = new SimpleButton();
            buttonGenerate = new Button();
            passwordPolicyEditor1 = new PasswordPolicyEditor();
            ((ISupportInitialize)textEditPassword.Properties).BeginInit();
            SuspendLayout();
            // 
            // textEditPassword
            // 
            textEditPassword.Location = new Point(12, 105);
            textEditPassword.Name = "textEditPassword";
            textEditPassword.Properties.Appearance.Font = new Font("Courier New", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            textEditPassword.Properties.Appearance.Options.UseFont = true;
            textEditPassword.Properties.Appearance.Options.UseTextOptions = true;
            textEditPassword.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            textEditPassword.Properties.AppearanceFocused.Options.UseTextOptions = true;
            textEditPassword.Properties.AppearanceFocused.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center;
            textEditPassword.Size = new Size(348, 24);
            textEditPassword.TabIndex = 1;
            // 
            // simpleButtonClipboard
            // 
            simpleButtonClipboard.Location = new Point(184, 137);
            simpleButtonClipboard.Name = "simpleButtonClipboard";
            simpleButtonClipboard.Size = new Size(130, 23);
            simpleButtonClipboard.TabIndex = 4;
            simpleButtonClipboard.Text = "Copy to Clipboard";
            simpleButtonClipboard.Click += new EventHandler(simpleButtonClipboard_Click);
            // 
            // simpleButtonClose
            // 
            simpleButtonClose.DialogResult = DialogResult.Cancel;
            simpleButtonClose.Location = new Point(320, 137);
            simpleButtonClose.Name = "simpleButtonClose";
            simpleButtonClose.Size = new Size(75, 23);
            simpleButtonClose.TabIndex = 5;
            simpleButtonClose.Text = "Close";
            simpleButtonClose.Click += new EventHandler(simpleButtonClose_Click);
            // 
            // simpleButtonUsePwd
            // 
            simpleButtonUsePwd.Location = new Point(48, 137);
            simpleButtonUsePwd.Name = "simpleButtonUsePwd";
            simpleButtonUsePwd.Size = new Size(130, 23);
            simpleButtonUsePwd.TabIndex = 3;
            simpleButtonUsePwd.Text = "Use this Password";
            simpleButtonUsePwd.Click += new EventHandler(simpleButtonUsePwd_Click);
            // 
            // buttonGenerate
            // 
            buttonGenerate.BackgroundImage = ((Image)(resources.GetObject("buttonGenerate.BackgroundImage")));
            buttonGenerate.BackgroundImageLayout = ImageLayout.Zoom;
            buttonGenerate.Location = new Point(366, 106);
            buttonGenerate.Name = "buttonGenerate";
            buttonGenerate.Size = new Size(28, 23);
            buttonGenerate.TabIndex = 2;
            buttonGenerate.UseVisualStyleBackColor = true;
            buttonGenerate.Click += new EventHandler(buttonGenerate_Click);
            // 
            // passwordPolicyEditor1
            // 
            passwordPolicyEditor1.Dock = DockStyle.Top;
            passwordPolicyEditor1.Location = new Point(0, 0);
            passwordPolicyEditor1.Name = "passwordPolicyEditor1";
            passwordPolicyEditor1.PasswordPolicy = null;
            passwordPolicyEditor1.ShowMinNumberCharacters = false;
            passwordPolicyEditor1.Size = new Size(407, 105);
            passwordPolicyEditor1.TabIndex = 0;
            passwordPolicyEditor1.DataModified += new EventHandler(passwordPolicyEditor1_DataModified);
            // 
            // PasswordGeneratorForm
            // 
            AcceptButton = simpleButtonUsePwd;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            AutoValidate = AutoValidate.EnablePreventFocusChange;
            CancelButton = simpleButtonClose;
            ClientSize = new Size(407, 167);
            Controls.Add(buttonGenerate);
            Controls.Add(simpleButtonUsePwd);
            Controls.Add(simpleButtonClose);
            Controls.Add(simpleButtonClipboard);
            Controls.Add(textEditPassword);
            Controls.Add(passwordPolicyEditor1);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            Name = "PasswordGeneratorForm";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Password Generator";
            ((ISupportInitialize)textEditPassword.Properties).EndInit();
            ResumeLayout(false);
        }
    }
}
