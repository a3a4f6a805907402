/*
 * Lists the open template requests fetched from the workflow service and lets an administrator act
 * on the selected one. Loading the form and Refresh both call RefreshTasksAsync, which clears the
 * list, refills it with one row per request and keeps each request object in its row's Tag. Create
 * Template hands the request's web address to the AdminForm given at construction. Complete and
 * Reject send a status for the selected request and then reload the list, with results and errors
 * shown in the message label.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Desktop.Service;

namespace CalmeMex.Desktop.Client.Controls.Workflow
{
    /// <summary>
    /// The administrators' notifications: the users' open requests for new templates. A request
    /// with a web address can be turned into a new web template.
    /// </summary>
    public class AdminTaskList : Form
    {
        /// <summary>
        /// The form that builds templates from requests; only the second constructor sets it.
        /// </summary>
        private readonly AdminForm _adminForm;
        private IContainer components;
        private ListView listViewTasks;
        private Button buttonCreate;
        private Button buttonComplete;
        private Button buttonReject;
        private Button buttonRefresh;
        private Label labelMessage;

        public AdminTaskList()
        {
            InitializeComponent();
        }

        public AdminTaskList(AdminForm adminForm) : this()
        {
            _adminForm = adminForm;
        }

        protected override async void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            await RefreshTasksAsync();
        }

        private async System.Threading.Tasks.Task RefreshTasksAsync()
        {
            // Cleared first, so with no connection the list stays empty instead of showing old
            // rows.
            listViewTasks.Items.Clear();
            if (MainForm.WorkflowService == null)
            {
                labelMessage.Text = "Notifications are only available while connected to the server.";
                return;
            }
            try
            {
                // Row columns in order: application, web address, requester, creation time in the
                // short general "g" format, comments.
                foreach (var task in await MainForm.WorkflowService.GetAdminTasksAsync())
                {
                    listViewTasks.Items.Add(new ListViewItem(new[] { task.ApplicationName, task.Url, task.RequestedBy, task.Created.ToString("g"), task.Comments }) { Tag = task });
                }
                // After a full load the label reports the count; three rows give "3 open
                // request(s).".
                labelMessage.Text = $"{listViewTasks.Items.Count} open request(s).";
            }
            catch (Exception ex)
            {
                // Only the exception message is shown; rows added before the failure stay in the
                // list.
                labelMessage.Text = ex.Message;
            }
        }

        /// <summary>
        /// The list allows one selection, so the first selected item is the only one; null when
        /// nothing is selected or the Tag holds no WorkflowInstance.
        /// </summary>
        private WorkflowInstance SelectedTask => listViewTasks.SelectedItems.Cast<ListViewItem>().FirstOrDefault()?.Tag as WorkflowInstance;

        private void buttonCreate_Click(object sender, EventArgs e)
        {
            var task = SelectedTask;
            // Requests without a web address are ignored, since the template is built from that
            // address.
            if (task != null && !string.IsNullOrEmpty(task.Url))
            {
                _adminForm.DoWebTemplateFromUserRequest(task.Url);
            }
        }

        private async void buttonComplete_Click(object sender, EventArgs e)
        {
            await CompleteAsync("Completed");
        }

        private async void buttonReject_Click(object sender, EventArgs e)
        {
            await CompleteAsync("Rejected");
        }

        private async System.Threading.Tasks.Task CompleteAsync(string status)
        {
            var task = SelectedTask;
            if (task == null)
            {
                return;
            }
            var response = await MainForm.WorkflowService.CompleteTaskAsync(task.WorkflowInstanceId, status);
            // On success the status is lowered into the text, so "Rejected" for application X
            // gives "Request for X rejected."; otherwise the service's Result text is shown. The
            // list reloads either way.
            labelMessage.Text = response.Successful ? $"Request for {task.ApplicationName} {status.ToLowerInvariant()}." : response.Result;
            await RefreshTasksAsync();
        }

        private async void buttonRefresh_Click(object sender, EventArgs e)
        {
            await RefreshTasksAsync();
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
            listViewTasks = new ListView();
            buttonCreate = new Button();
            buttonComplete = new Button();
            buttonReject = new Button();
            buttonRefresh = new Button();
            labelMessage = new Label();
            SuspendLayout();

            listViewTasks.Columns.Add("Application", 140);
            listViewTasks.Columns.Add("Web address", 200);
            listViewTasks.Columns.Add("Requested by", 100);
            listViewTasks.Columns.Add("Created", 110);
            listViewTasks.Columns.Add("Comments", 160);
            listViewTasks.FullRowSelect = true;
            listViewTasks.Location = new Point(12, 12);
            listViewTasks.MultiSelect = false;
            listViewTasks.Name = "listViewTasks";
            listViewTasks.Size = new Size(716, 260);
            listViewTasks.View = View.Details;

            labelMessage.Location = new Point(12, 284);
            labelMessage.Name = "labelMessage";
            labelMessage.Size = new Size(330, 20);

            buttonCreate.Location = new Point(348, 280);
            buttonCreate.Name = "buttonCreate";
            buttonCreate.Size = new Size(120, 28);
            buttonCreate.Text = "Create Template";
            buttonCreate.Click += buttonCreate_Click;

            buttonComplete.Location = new Point(474, 280);
            buttonComplete.Name = "buttonComplete";
            buttonComplete.Size = new Size(80, 28);
            buttonComplete.Text = "Complete";
            buttonComplete.Click += buttonComplete_Click;

            buttonReject.Location = new Point(560, 280);
            buttonReject.Name = "buttonReject";
            buttonReject.Size = new Size(80, 28);
            buttonReject.Text = "Reject";
            buttonReject.Click += buttonReject_Click;

            buttonRefresh.Location = new Point(646, 280);
            buttonRefresh.Name = "buttonRefresh";
            buttonRefresh.Size = new Size(82, 28);
            buttonRefresh.Text = "Refresh";
            buttonRefresh.Click += buttonRefresh_Click;

            ClientSize = new Size(740, 320);
            Controls.AddRange(new Control[] { listViewTasks, labelMessage, buttonCreate, buttonComplete, buttonReject, buttonRefresh });
            Name = "AdminTaskList";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Notifications";
            ResumeLayout(false);
        }
    }
}
