/*
 * Edits a clone of a desktop application template, so the original is untouched while the user
 * types. The constructor loads the clone into the controls with _loading set, so the change
 * handlers don't write back. After that, any field change copies all of the control values into
 * the clone. IsModified compares the clone with the original. The editor also subscribes to the
 * script service, so that a page sent from the browser can fill in a new web template. Closing
 * must be called to unsubscribe.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Models;
using CalmeMex.Windows.Scripting;

namespace CalmeMex.Desktop.Client.Controls
{
    /// <summary>
    /// Edits a copy of an application template: its name and type, the program or page, the login
    /// script, the grouped credential, the password policy and the child actions.
    /// </summary>
    public class ApplicationTemplateEditor : BaseEditorControl
    {
        /// <summary>
        /// Each name's index is its type id minus DesktopApplication; the constructor and
        /// Field_Changed both rely on this order.
        /// </summary>
        private static readonly string[] _typeNames = { "100 Desktop application", "101 Web login", "102 Request a new application", "103 Vault entry" };
        /// <summary>
        /// Wraps the clone's ChildActions list, so grid edits reach that list, which Field_Changed
        /// then replaces with a copy.
        /// </summary>
        private readonly BindingList<ApplicationChildAction> _childActions;
        /// <summary>
        /// True only while the constructor fills the controls, so that their change events don't
        /// write half-loaded values into Template.
        /// </summary>
        private bool _loading;
        private IContainer components;
        private Label labelName;
        private TextBox textBoxName;
        private Label labelType;
        private ComboBox comboBoxType;
        private Label labelPath;
        private TextBox textBoxPath;
        private Label labelArguments;
        private TextBox textBoxArguments;
        private Label labelScript;
        private TextBox textBoxScript;
        private Label labelGroup;
        private ComboBox comboBoxGroup;
        private Label labelPolicy;
        private PasswordPolicyEditor passwordPolicyEditor;
        private Label labelChildActions;
        private DataGridView dataGridViewChildActions;
        private Label labelRestart;

        public ApplicationTemplateEditor()
        {
            InitializeComponent();
        }

        public ApplicationTemplateEditor(MainForm mainForm, DesktopApplicationTemplate template, bool requiresRestart) : this()
        {
            MainForm = mainForm;
            OriginalTemplate = template;
            Template = template.Clone();
            labelRestart.Visible = requiresRestart;
            _loading = true;
            textBoxName.Text = Template.ApplicationName;
            // Ids below DesktopApplication are clamped to the first entry; an id of
            // DesktopApplication + 2 selects index 2.
            comboBoxType.SelectedIndex = Math.Max(0, Template.TemplateTypeId - DesktopApplicationTemplate.DesktopApplication);
            textBoxPath.Text = Template.PathToApp;
            textBoxArguments.Text = Template.CommandLineArgs;
            textBoxScript.Text = Template.AutoTypeExpression;
            // The "(none)" string stays at index 0; in Field_Changed, the cast to GroupCredential
            // fails on it and stores a null GroupPasswordId.
            comboBoxGroup.Items.Add("(none)");
            comboBoxGroup.Items.AddRange(mainForm.AllGroupedCredentials.Cast<object>().ToArray());
            // If no credential matches the template's id, "(none)" is selected.
            comboBoxGroup.SelectedItem = mainForm.AllGroupedCredentials.FirstOrDefault(g => g.AccountTemplateGroupCredentialId == Template.GroupPasswordId) ?? (object)"(none)";
            // A null policy gets a new one in the editor only; Template keeps null until the
            // editor raises DataModified.
            passwordPolicyEditor.PasswordPolicy = Template.PasswordPolicy ?? new PasswordPolicy();
            _childActions = new BindingList<ApplicationChildAction>(Template.ChildActions);
            dataGridViewChildActions.DataSource = _childActions;
            // Cleared before subscribing, so a page from the browser is written into Template.
            _loading = false;
            if (MainForm.ScriptService != null)
            {
                MainForm.ScriptService.WebTemplateAdded += ScriptService_WebTemplateAdded;
            }
        }

        /// <summary>
        /// The template as it was opened, which saving updates.
        /// </summary>
        public DesktopApplicationTemplate OriginalTemplate { get; }

        /// <summary>
        /// The edited copy.
        /// </summary>
        public DesktopApplicationTemplate Template { get; }

        /// <summary>
        /// Equals on the original compares it with the clone, so undoing a change by hand makes
        /// this false again.
        /// </summary>
        public override bool IsModified => !OriginalTemplate.Equals(Template);

        private void Field_Changed(object sender, EventArgs e)
        {
            if (_loading)
            {
                return;
            }
            Template.ApplicationName = textBoxName.Text;
            // The inverse of the mapping in the constructor: index 3 saves DesktopApplication + 3.
            Template.TemplateTypeId = DesktopApplicationTemplate.DesktopApplication + comboBoxType.SelectedIndex;
            Template.PathToApp = textBoxPath.Text;
            Template.CommandLineArgs = textBoxArguments.Text;
            Template.AutoTypeExpression = textBoxScript.Text;
            Template.GroupPasswordId = (comboBoxGroup.SelectedItem as GroupCredential)?.AccountTemplateGroupCredentialId;
            // ToList stores a copy of the bound list, not the BindingList itself.
            Template.ChildActions = _childActions.ToList();
        }

        private void passwordPolicyEditor_DataModified(object sender, EventArgs e)
        {
            if (!_loading)
            {
                Template.PasswordPolicy = passwordPolicyEditor.PasswordPolicy;
            }
        }

        /// <summary>
        /// A page address from the browser fills a new web template that has none yet.
        /// </summary>
        private void ScriptService_WebTemplateAdded(object sender, WebTemplateAddedEventArgs e)
        {
            // BeginInvoke queues the update on this control's UI thread without blocking whoever
            // raised the event.
            BeginInvoke(new Action(() =>
            {
                // Fills only a web template that is still unsaved (negative id) and has no address
                // yet, so a later page never overwrites one.
                if (Template.IsWebTemplate && Template.DataSetInstanceTemplateId < 0 && string.IsNullOrEmpty(Template.CommandLineArgs))
                {
                    // Setting the boxes raises Field_Changed, which writes the new values into
                    // Template.
                    textBoxArguments.Text = e.Url;
                    if (string.IsNullOrEmpty(textBoxName.Text) && Uri.TryCreate(e.Url, UriKind.Absolute, out var uri))
                    {
                        // A name is made from the host only when the user has typed none.
                        textBoxName.Text = WebScriptIdentifier.GetTitleFromUrl(uri.Host);
                    }
                    if (!string.IsNullOrEmpty(e.Script))
                    {
                        textBoxScript.Text = e.Script;
                    }
                }
            }));
        }

        /// <summary>
        /// Without this, the service would keep a reference to the editor and keep queuing updates
        /// to it after it has closed.
        /// </summary>
        public override void Closing()
        {
            if (MainForm.ScriptService != null)
            {
                MainForm.ScriptService.WebTemplateAdded -= ScriptService_WebTemplateAdded;
            }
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
        /// Lays one labelled row out at top; the label is 3 lower to line its text up with the
        /// field, and a 64-high script box at 136 ends at 200, before the next row at 208.
        /// </summary>
        private static void Place(Control label, Control field, int top, string text, int height = 23)
        {
            label.Location = new Point(8, top + 3);
            label.Size = new Size(120, 20);
            label.Text = text;
            field.Location = new Point(132, top);
            field.Size = new Size(360, height);
        }

        private void InitializeComponent()
        {
            components = new Container();
            labelName = new Label();
            textBoxName = new TextBox();
            labelType = new Label();
            comboBoxType = new ComboBox();
            labelPath = new Label();
            textBoxPath = new TextBox();
            labelArguments = new Label();
            textBoxArguments = new TextBox();
            labelScript = new Label();
            textBoxScript = new TextBox();
            labelGroup = new Label();
            comboBoxGroup = new ComboBox();
            labelPolicy = new Label();
            passwordPolicyEditor = new PasswordPolicyEditor();
            labelChildActions = new Label();
            dataGridViewChildActions = new DataGridView();
            labelRestart = new Label();
            ((ISupportInitialize)dataGridViewChildActions).BeginInit();
            SuspendLayout();

            Place(labelName, textBoxName, 8, "Application name");
            textBoxName.Name = "textBoxName";
            Place(labelType, comboBoxType, 40, "Type");
            comboBoxType.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxType.Items.AddRange(_typeNames);
            comboBoxType.Name = "comboBoxType";
            Place(labelPath, textBoxPath, 72, "Path to App");
            textBoxPath.Name = "textBoxPath";
            Place(labelArguments, textBoxArguments, 104, "Arguments or URL");
            textBoxArguments.Name = "textBoxArguments";
            // Multiline comes before the size, so that Mono wraps the text at the box's width.
            textBoxScript.Multiline = true;
            Place(labelScript, textBoxScript, 136, "Login script", 64);
            textBoxScript.Name = "textBoxScript";
            Place(labelGroup, comboBoxGroup, 208, "Grouped credential");
            comboBoxGroup.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxGroup.Name = "comboBoxGroup";
            Place(labelPolicy, passwordPolicyEditor, 240, "Password policy", 150);
            passwordPolicyEditor.Name = "passwordPolicyEditor";
            passwordPolicyEditor.DataModified += passwordPolicyEditor_DataModified;
            Place(labelChildActions, dataGridViewChildActions, 398, "Child actions", 96);
            dataGridViewChildActions.Name = "dataGridViewChildActions";

            labelRestart.ForeColor = Color.DarkGoldenrod;
            labelRestart.Location = new Point(8, 500);
            labelRestart.Name = "labelRestart";
            labelRestart.Size = new Size(484, 20);
            labelRestart.Text = "Users see changes to templates when their clients next load their logins.";

            foreach (var field in new Control[] { textBoxName, textBoxPath, textBoxArguments, textBoxScript })
            {
                field.TextChanged += Field_Changed;
            }
            comboBoxType.SelectedIndexChanged += Field_Changed;
            comboBoxGroup.SelectedIndexChanged += Field_Changed;
            dataGridViewChildActions.CellValueChanged += Field_Changed;
            dataGridViewChildActions.UserAddedRow += Field_Changed;
            dataGridViewChildActions.UserDeletedRow += Field_Changed;

            AutoScroll = true;
            Controls.AddRange(new Control[] { labelName, textBoxName, labelType, comboBoxType, labelPath, textBoxPath, labelArguments, textBoxArguments, labelScript, textBoxScript,
                labelGroup, comboBoxGroup, labelPolicy, passwordPolicyEditor, labelChildActions, dataGridViewChildActions, labelRestart });
            Name = "ApplicationTemplateEditor";
            Size = new Size(500, 530);
            ((ISupportInitialize)dataGridViewChildActions).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
