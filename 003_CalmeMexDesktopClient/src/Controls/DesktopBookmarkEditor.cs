/*
 * Edits a desktop application login or vault entry bookmark in place. A Login tab holds the title,
 * application and credentials, and an Advanced tab holds the program, its arguments and the login
 * script. Each time a bookmark is shown, the application list is rebuilt from the main form's
 * desktop application and vault entry templates, sorted by name. Text changes write all the fields
 * back at once. A change of application updates the bookmark's template and its
 * DataSetInstanceTemplateId. OnLoad applies IsReadOnly, and Change Password runs the base class's
 * password change before showing the bookmark again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Windows.Controls;

namespace CalmeMex.Desktop.Client.Controls
{
    /// <summary>
    /// Edits a desktop application login or a vault entry: its application, credentials and, on
    /// the Advanced tab, the program, its arguments and the login script.
    /// </summary>
    public class DesktopBookmarkEditor : BaseEditorControl
    {
        /// <summary>
        /// True while ShowBookmark fills the controls, so that their change events don't write back
        /// into the bookmark.
        /// </summary>
        private bool _loading;
        private IContainer components;
        private TabControl tabControl;
        private TabPage tabPageLogin;
        private TabPage tabPageAdvanced;
        private Label labelTitle;
        private TextBox textBoxTitle;
        private Label labelTemplate;
        private ComboBox comboBoxTemplate;
        private Label labelUserName;
        private TextBox textBoxUserName;
        private Label labelPassword;
        private TextBoxSecure textBoxPassword;
        private Button buttonChangePassword;
        private Label labelPathToApp;
        private TextBox textBoxPathToApp;
        private Label labelArguments;
        private TextBox textBoxArguments;
        private Label labelScript;
        private TextBox textBoxScript;

        public DesktopBookmarkEditor()
        {
            InitializeComponent();
        }

        public DesktopBookmark Bookmark
        {
            get => _bookmark;
            set
            {
                _bookmark = value;
                // Always reloads the controls, including the template list; a null bookmark
                // empties the boxes.
                ShowBookmark();
            }
        }

        private void ShowBookmark()
        {
            _loading = true;
            // Setting DataSource can select an item and raise SelectedIndexChanged; _loading stops
            // that from replacing the bookmark's template. Without a MainForm, the list is null.
            comboBoxTemplate.DataSource = MainForm?.AllTemplates
                .Where(t => t.TemplateTypeId == DesktopApplicationTemplate.DesktopApplication || t.TemplateTypeId == DesktopApplicationTemplate.VaultEntry)
                .OrderBy(t => t.ApplicationName).ToList();
            // The bookmark's template is selected only when it is among the filtered templates.
            comboBoxTemplate.SelectedItem = _bookmark?.ApplicationTemplate;
            textBoxTitle.Text = _bookmark?.Title;
            textBoxUserName.Text = _bookmark?.UserName;
            textBoxPassword.Text = _bookmark?.Password;
            textBoxPathToApp.Text = _bookmark?.PathToApp;
            textBoxArguments.Text = _bookmark?.CommandLineArgs;
            textBoxScript.Text = _bookmark?.AutoTypeExpression;
            _loading = false;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Applied here because the dialogs set IsReadOnly after the bookmark.
            foreach (var box in new[] { textBoxTitle, textBoxUserName, textBoxPassword.TextBox, textBoxPathToApp, textBoxArguments, textBoxScript })
            {
                // For the password, ReadOnly is set on the TextBox inside TextBoxSecure.
                box.ReadOnly = IsReadOnly;
            }
            // A read-only editor also locks the choice of application and the password change.
            comboBoxTemplate.Enabled = !IsReadOnly;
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
            _bookmark.PathToApp = textBoxPathToApp.Text;
            _bookmark.CommandLineArgs = textBoxArguments.Text;
            _bookmark.AutoTypeExpression = textBoxScript.Text;
            // The model marks the login modified only when a credential really changes.
            _bookmark.UserName = textBoxUserName.Text;
            _bookmark.Password = textBoxPassword.Text;
        }

        private void comboBoxTemplate_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Also ignores a selection that is not a template, such as no selection at all.
            if (_loading || _bookmark == null || !(comboBoxTemplate.SelectedItem is DesktopApplicationTemplate template))
            {
                return;
            }
            _bookmark.ApplicationTemplate = template;
            // Keeps the bookmark's template id in step with the template just chosen.
            _bookmark.DataSetInstanceTemplateId = template.DataSetInstanceTemplateId;
        }

        private void buttonChangePassword_Click(object sender, EventArgs e)
        {
            // Only a bookmark with an application template can have its password changed.
            if (_bookmark?.ApplicationTemplate == null)
            {
                return;
            }
            ChangeBookmarkPassword(_bookmark);
            // Shows the new password; ShowBookmark sets _loading, so the reload doesn't write
            // back.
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
        /// Lays out one labelled row: label at x 12, field at x 126 with the given width, and the
        /// label 3 lower so its text lines up with the field.
        /// </summary>
        private static void Place(Control label, Control field, int top, string text, int width = 300)
        {
            label.Location = new Point(12, top + 3);
            label.Size = new Size(110, 20);
            label.Text = text;
            field.Location = new Point(126, top);
            field.Size = new Size(width, 23);
        }

        /// <summary>
        /// Rows on both tabs start at a top of 16, because each tab page places its own controls
        /// from its own corner.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            tabControl = new TabControl();
            tabPageLogin = new TabPage();
            tabPageAdvanced = new TabPage();
            labelTitle = new Label();
            textBoxTitle = new TextBox();
            labelTemplate = new Label();
            comboBoxTemplate = new ComboBox();
            labelUserName = new Label();
            textBoxUserName = new TextBox();
            labelPassword = new Label();
            textBoxPassword = new TextBoxSecure();
            buttonChangePassword = new Button();
            labelPathToApp = new Label();
            textBoxPathToApp = new TextBox();
            labelArguments = new Label();
            textBoxArguments = new TextBox();
            labelScript = new Label();
            textBoxScript = new TextBox();
            tabControl.SuspendLayout();
            SuspendLayout();

            Place(labelTitle, textBoxTitle, 16, "Title");
            textBoxTitle.Name = "textBoxTitle";
            Place(labelTemplate, comboBoxTemplate, 48, "Application");
            comboBoxTemplate.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxTemplate.Name = "comboBoxTemplate";
            Place(labelUserName, textBoxUserName, 80, "User name");
            textBoxUserName.Name = "textBoxUserName";
            Place(labelPassword, textBoxPassword, 112, "Password");
            textBoxPassword.Name = "textBoxPassword";
            buttonChangePassword.Location = new Point(126, 146);
            buttonChangePassword.Name = "buttonChangePassword";
            buttonChangePassword.Size = new Size(160, 28);
            buttonChangePassword.Text = "Change Password...";
            buttonChangePassword.Click += buttonChangePassword_Click;

            Place(labelPathToApp, textBoxPathToApp, 16, "Path to App");
            textBoxPathToApp.Name = "textBoxPathToApp";
            Place(labelArguments, textBoxArguments, 48, "Arguments");
            textBoxArguments.Name = "textBoxArguments";
            Place(labelScript, textBoxScript, 80, "Login script");
            textBoxScript.Multiline = true;
            textBoxScript.Name = "textBoxScript";
            textBoxScript.Size = new Size(300, 120);

            tabPageLogin.Controls.AddRange(new Control[] { labelTitle, textBoxTitle, labelTemplate, comboBoxTemplate, labelUserName, textBoxUserName, labelPassword, textBoxPassword, buttonChangePassword });
            tabPageLogin.Name = "tabPageLogin";
            tabPageLogin.Text = "Login";
            tabPageAdvanced.Controls.AddRange(new Control[] { labelPathToApp, textBoxPathToApp, labelArguments, textBoxArguments, labelScript, textBoxScript });
            tabPageAdvanced.Name = "tabPageAdvanced";
            tabPageAdvanced.Text = "Advanced";
            tabControl.Controls.Add(tabPageLogin);
            tabControl.Controls.Add(tabPageAdvanced);
            tabControl.Dock = DockStyle.Fill;
            tabControl.Name = "tabControl";

            foreach (var box in new Control[] { textBoxTitle, textBoxUserName, textBoxPassword, textBoxPathToApp, textBoxArguments, textBoxScript })
            {
                box.TextChanged += Field_Changed;
            }
            comboBoxTemplate.SelectedIndexChanged += comboBoxTemplate_SelectedIndexChanged;

            Controls.Add(tabControl);
            Name = "DesktopBookmarkEditor";
            Size = new Size(457, 362);
            tabControl.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
