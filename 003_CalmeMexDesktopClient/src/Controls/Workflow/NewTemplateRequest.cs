/*
 * Collects an application name, web address and comments and sends them to the workflow service as
 * a template request. The constructor copies the known templates, and Request checks the trimmed
 * name against them before sending, so an existing template can be picked instead. The dialog
 * closes with OK only after the service reports success. An empty name, no connection, a refused
 * request or an exception keep it open with a message in the red label.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Controls.Workflow
{
    /// <summary>
    /// Asks the administrators for a template for an application that has none. Naming an
    /// application that has one offers that template instead: the dialog then ends with Cancel and
    /// ExtantTemplate set.
    /// </summary>
    public class NewTemplateRequest : Form
    {
        private readonly MainForm _mainForm;
        /// <summary>
        /// A private copy of the templates passed in; a null argument becomes an empty list, so the
        /// name check then finds nothing.
        /// </summary>
        private readonly List<DesktopApplicationTemplate> _existing;
        private IContainer components;
        private Label labelName;
        private TextBox textBoxName;
        private Label labelUrl;
        private TextBox textBoxUrl;
        private Label labelComments;
        private TextBox textBoxComments;
        private Button buttonRequest;
        private Button buttonCancel;
        private Label labelMessage;

        public NewTemplateRequest()
        {
            InitializeComponent();
        }

        public NewTemplateRequest(MainForm mainForm, IEnumerable<DesktopApplicationTemplate> existingTemplates) : this()
        {
            _mainForm = mainForm;
            _existing = existingTemplates?.ToList() ?? new List<DesktopApplicationTemplate>();
        }

        /// <summary>
        /// Set only when the user accepts an existing template; the Cancel button also gives
        /// DialogResult.Cancel but leaves this null.
        /// </summary>
        public DesktopApplicationTemplate ExtantTemplate { get; private set; }

        private async void buttonRequest_Click(object sender, EventArgs e)
        {
            // Trimmed first, so a name of only spaces counts as empty.
            var name = textBoxName.Text.Trim();
            if (name.Length == 0)
            {
                labelMessage.Text = "Please name the application.";
                return;
            }
            // Matching ignores case, so "Mail" finds a template named "mail"; if names repeat, the
            // first match wins.
            var extant = _existing.FirstOrDefault(t => string.Equals(t.ApplicationName, name, StringComparison.OrdinalIgnoreCase));
            if (extant != null)
            {
                var answer = MessageBox.Show(this, $"There is already a template for '{extant.ApplicationName}'. Do you want to use it?",
                    "Template Exists", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                // Answering No falls through and sends the request anyway under the typed name.
                if (answer == DialogResult.Yes)
                {
                    ExtantTemplate = extant;
                    // Setting DialogResult ends the modal dialog; Cancel here means no request was
                    // sent.
                    DialogResult = DialogResult.Cancel;
                    return;
                }
            }
            if (MainForm.WorkflowService == null)
            {
                labelMessage.Text = "Requests can only be sent while connected to the server.";
                return;
            }
            // Disabled during the call so Enter or a second click cannot send the request twice;
            // finally enables it again on every path, including the early returns.
            buttonRequest.Enabled = false;
            try
            {
                // The web address is trimmed, but the comments go as typed and may be empty.
                var response = await MainForm.WorkflowService.RequestNewTemplateAsync(name, textBoxUrl.Text.Trim(), textBoxComments.Text);
                if (!response.Successful)
                {
                    labelMessage.Text = response.Result;
                    return;
                }
                MessageBox.Show(this, "Your request has been sent to your administrators.", "Request Sent", MessageBoxButtons.OK, MessageBoxIcon.Information);
                DialogResult = DialogResult.OK;
            }
            catch (Exception ex)
            {
                labelMessage.Text = ex.Message;
            }
            finally
            {
                buttonRequest.Enabled = true;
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
        /// Lays out one label and field row: the label sits 3 pixels lower than the field so their
        /// text lines up, and the field starts 126 pixels in, 300 wide. For example, top 76 with
        /// height 60 puts the comments box from y 76 to 136.
        /// </summary>
        private static void Place(Control label, Control field, int top, string text, int height = 23)
        {
            label.Location = new Point(12, top + 3);
            label.Size = new Size(110, 20);
            label.Text = text;
            field.Location = new Point(126, top);
            field.Size = new Size(300, height);
        }

        private void InitializeComponent()
        {
            components = new Container();
            labelName = new Label();
            textBoxName = new TextBox();
            labelUrl = new Label();
            textBoxUrl = new TextBox();
            labelComments = new Label();
            textBoxComments = new TextBox();
            buttonRequest = new Button();
            buttonCancel = new Button();
            labelMessage = new Label();
            SuspendLayout();

            Place(labelName, textBoxName, 12, "Application");
            textBoxName.Name = "textBoxName";
            Place(labelUrl, textBoxUrl, 44, "Web address");
            textBoxUrl.Name = "textBoxUrl";
            Place(labelComments, textBoxComments, 76, "Comments", 60);
            textBoxComments.Multiline = true;
            textBoxComments.Name = "textBoxComments";

            labelMessage.ForeColor = Color.Firebrick;
            labelMessage.Location = new Point(12, 144);
            labelMessage.Name = "labelMessage";
            labelMessage.Size = new Size(414, 20);

            buttonRequest.Location = new Point(244, 170);
            buttonRequest.Name = "buttonRequest";
            buttonRequest.Size = new Size(88, 28);
            buttonRequest.Text = "Request";
            buttonRequest.Click += buttonRequest_Click;

            buttonCancel.DialogResult = DialogResult.Cancel;
            buttonCancel.Location = new Point(338, 170);
            buttonCancel.Name = "buttonCancel";
            buttonCancel.Size = new Size(88, 28);
            buttonCancel.Text = "Cancel";

            AcceptButton = buttonRequest;
            CancelButton = buttonCancel;
            ClientSize = new Size(440, 212);
            Controls.AddRange(new Control[] { labelName, textBoxName, labelUrl, textBoxUrl, labelComments, textBoxComments, labelMessage, buttonRequest, buttonCancel });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "NewTemplateRequest";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Request a New Application";
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
