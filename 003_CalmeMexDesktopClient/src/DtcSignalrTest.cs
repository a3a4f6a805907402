/*
 * Shows the messaging hub's port, the connection IDs of connected browser add-ons and the hub's
 * message log. It sends the script typed in the box to the selected connection. Both lists are
 * snapshots, taken at construction and again on Refresh, and they do not update between those.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Support;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// Shows the browser add-ons connected to the client and sends one of them a test script.
    /// </summary>
    public class DtcSignalrTest : Form
    {
        private IContainer components;
        private Label labelServer;
        private ListBox listBoxConnections;
        private TextBox textBoxScript;
        private Button buttonSend;
        private Button buttonRefresh;
        private ListBox listBoxMessages;

        public DtcSignalrTest()
        {
            InitializeComponent();
            RefreshLists();
        }

        private void RefreshLists()
        {
            labelServer.Text = $"Hub messagingHub on port {BhoSignalrServer.Port}; connected add-ons:";
            // Connections are sorted by their value and only the keys are shown, so each list item
            // is a connection ID string; ToList copies the current entries.
            listBoxConnections.DataSource = MessagingHub.Connections.OrderBy(c => c.Value).Select(c => c.Key).ToList();
            listBoxMessages.DataSource = MessagingHub.Messages.ToList();
        }

        private void buttonRefresh_Click(object sender, EventArgs e)
        {
            RefreshLists();
        }

        private void buttonSend_Click(object sender, EventArgs e)
        {
            // Nothing is sent when no connection is selected.
            if (listBoxConnections.SelectedItem is string connectionId)
            {
                MessagingHub.SendScript(connectionId, textBoxScript.Text);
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

        private void InitializeComponent()
        {
            components = new Container();
            labelServer = new Label();
            listBoxConnections = new ListBox();
            textBoxScript = new TextBox();
            buttonSend = new Button();
            buttonRefresh = new Button();
            listBoxMessages = new ListBox();
            SuspendLayout();

            labelServer.Location = new Point(12, 12);
            labelServer.Name = "labelServer";
            labelServer.Size = new Size(476, 20);

            listBoxConnections.Location = new Point(12, 36);
            listBoxConnections.Name = "listBoxConnections";
            listBoxConnections.Size = new Size(476, 84);

            textBoxScript.Location = new Point(12, 128);
            textBoxScript.Name = "textBoxScript";
            textBoxScript.Size = new Size(380, 23);
            textBoxScript.Text = "{SetField #username}test{End}";

            buttonSend.Location = new Point(400, 126);
            buttonSend.Name = "buttonSend";
            buttonSend.Size = new Size(88, 28);
            buttonSend.Text = "Send Script";
            buttonSend.Click += buttonSend_Click;

            listBoxMessages.Location = new Point(12, 162);
            listBoxMessages.Name = "listBoxMessages";
            listBoxMessages.Size = new Size(476, 84);

            buttonRefresh.Location = new Point(400, 254);
            buttonRefresh.Name = "buttonRefresh";
            buttonRefresh.Size = new Size(88, 28);
            buttonRefresh.Text = "Refresh";
            buttonRefresh.Click += buttonRefresh_Click;

            ClientSize = new Size(500, 294);
            Controls.AddRange(new Control[] { labelServer, listBoxConnections, textBoxScript, buttonSend, listBoxMessages, buttonRefresh });
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "DtcSignalrTest";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Browser Add-on Link";
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
