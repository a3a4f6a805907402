/*
 * Edits a web login's bookmark in place, without a copy. Setting Bookmark shows its values with
 * _loading set, and each text change then writes every field straight back to the bookmark. OnLoad
 * applies IsReadOnly to the boxes and the Change Password button. The button passes the bookmark
 * to the base class's ChangeBookmarkPassword and then shows the bookmark again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Windows.Controls;

namespace CalmeMex.Desktop.Client.Controls
{
    /// <summary>
    /// Edits a web login: its title, page, credentials and the script that fills the page.
    /// </summary>
    public class BasicWebBookmarkEditor : BaseEditorControl
    {
        /// <summary>
        /// True while ShowBookmark fills the boxes, so that their TextChanged events don't write
        /// back.
        /// </summary>
        private bool _loading;
        private IContainer components;
        private Label labelTitle;
        private TextBox textBoxTitle;
        private Label labelUrl;
        private TextBox textBoxUrl;
        private Label labelUserName;
        private TextBox textBoxUserName;
        private Label labelPassword;
        private TextBoxSecure textBoxPassword;
        private Button buttonChangePassword;
        private Label labelScript;
        private TextBox textBoxScript;

        public BasicWebBookmarkEditor()
        {
            InitializeComponent();
        }

        public DesktopBookmark Bookmark
        {
            get => _bookmark;
            set
            {
                _bookmark = value;
                // Setting a bookmark always reloads the boxes; null clears them all.
                ShowBookmark();
            }
        }

        private void ShowBookmark()
        {
            _loading = true;
            textBoxTitle.Text = _bookmark?.Title;
            textBoxUrl.Text = _bookmark?.CommandLineArgs;
            textBoxUserName.Text = _bookmark?.UserName;
            textBoxPassword.Text = _bookmark?.Password;
            textBoxScript.Text = _bookmark?.AutoTypeExpression;
            _loading = false;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Applied here because the dialog sets IsReadOnly after the bookmark.
            foreach (var box in new[] { textBoxTitle, textBoxUrl, textBoxUserName, textBoxPassword.TextBox, textBoxScript })
            {
                // For the password, ReadOnly is set on the TextBox inside TextBoxSecure.
                box.ReadOnly = IsReadOnly;
            }
            buttonChangePassword.Enabled = !IsReadOnly;
        }

        private void Field_Changed(object sender, EventArgs e)
        {
            // Edits made while no bookmark is set are dropped.
            if (_loading || _bookmark == null)
            {
                return;
            }
            _bookmark.Title = textBoxTitle.Text;
            _bookmark.CommandLineArgs = textBoxUrl.Text;
            _bookmark.AutoTypeExpression = textBoxScript.Text;
            // The model marks the login modified only when a credential really changes.
            _bookmark.UserName = textBoxUserName.Text;
            _bookmark.Password = textBoxPassword.Text;
        }

        private void buttonChangePassword_Click(object sender, EventArgs e)
        {
            // Only a bookmark with an application template can have its password changed.
            if (_bookmark?.ApplicationTemplate == null)
            {
                return;
            }
            ChangeBookmarkPassword(_bookmark);
            // Shows the new password; ShowBookmark sets _loading, so reloading the boxes doesn't
            // write back.
            ShowBookmark();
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
        /// Lays out one labelled row: label at x 12, field at x 116, and the label 3 lower so its
        /// text lines up with the field.
        /// </summary>
        private static void Place(Control label, Control field, int top, string text)
        {
            label.Location = new Point(12, top + 3);
            label.Size = new Size(100, 20);
            label.Text = text;
            field.Location = new Point(116, top);
            field.Size = new Size(300, 23);
        }

        private void InitializeComponent()
        {
            components = new Container();
            labelTitle = new Label();
            textBoxTitle = new TextBox();
            labelUrl = new Label();
            textBoxUrl = new TextBox();
            labelUserName = new Label();
            textBoxUserName = new TextBox();
            labelPassword = new Label();
            textBoxPassword = new TextBoxSecure();
            buttonChangePassword = new Button();
            labelScript = new Label();
            textBoxScript = new TextBox();
            SuspendLayout();

            Place(labelTitle, textBoxTitle, 12, "Title");
            textBoxTitle.Name = "textBoxTitle";
            Place(labelUrl, textBoxUrl, 44, "Web address");
            textBoxUrl.Name = "textBoxUrl";
            Place(labelUserName, textBoxUserName, 76, "User name");
            textBoxUserName.Name = "textBoxUserName";
            Place(labelPassword, textBoxPassword, 108, "Password");
            textBoxPassword.Name = "textBoxPassword";
            buttonChangePassword.Location = new Point(116, 140);
            buttonChangePassword.Name = "buttonChangePassword";
            buttonChangePassword.Size = new Size(160, 28);
            buttonChangePassword.Text = "Change Password...";
            buttonChangePassword.Click += buttonChangePassword_Click;
            Place(labelScript, textBoxScript, 176, "Login script");
            textBoxScript.Multiline = true;
            textBoxScript.Name = "textBoxScript";
            textBoxScript.Size = new Size(300, 92);

            foreach (var box in new Control[] { textBoxTitle, textBoxUrl, textBoxUserName, textBoxPassword, textBoxScript })
            {
                box.TextChanged += Field_Changed;
            }

            Controls.AddRange(new Control[] { labelTitle, textBoxTitle, labelUrl, textBoxUrl, labelUserName, textBoxUserName, labelPassword, textBoxPassword, buttonChangePassword, labelScript, textBoxScript });
            Name = "BasicWebBookmarkEditor";
            Size = new Size(431, 283);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
