/*
 * Shows the Active Directory details of the Windows user running the client as rows in a fixed
 * two-column dialog. The constructor builds the controls first, then asks DesktopAdFuncs for the
 * user's details and adds one name and value row for each detail. If the lookup or any later step
 * throws, an Error row with the exception message is added after the rows already added. Close is
 * both the accept and the cancel button.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.ActiveDirectory;

namespace CalmeMex.Desktop.Client
{
    /// <summary>
    /// The Active Directory details of the Windows user running the client.
    /// </summary>
    public class AdUserDetails : Form
    {
        private IContainer components;
        private ListView listViewDetails;
        private ColumnHeader columnHeaderName;
        private ColumnHeader columnHeaderValue;
        private Button buttonClose;

        public AdUserDetails()
        {
            // This must run first, because it creates listViewDetails, which each Add call fills.
            InitializeComponent();
            try
            {
                var user = DesktopAdFuncs.GetCurrentUserDetails();
                // A user with no domain gets a placeholder row here instead of an empty one.
                Add("Domain", user.Domain ?? "(not a domain account)");
                Add("Domain controller", user.DomainController);
                Add("Account", user.SamAccountName);
                Add("User principal name", user.UserPrincipalName);
                Add("Display name", user.DisplayName);
                Add("Given name", user.GivenName);
                Add("Surname", user.Surname);
                Add("Email", user.EmailAddress);
                Add("Telephone", user.Telephone);
                Add("Description", user.Description);
                Add("Groups", string.Join(", ", user.Groups));
            }
            catch (Exception e)
            {
                Add("Error", e.Message);
            }
        }

        private void Add(string name, string value)
        {
            // A null value becomes an empty string, so every row always has both of its cells.
            listViewDetails.Items.Add(new ListViewItem(new[] { name, value ?? string.Empty }));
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
            listViewDetails = new ListView();
            columnHeaderName = new ColumnHeader();
            columnHeaderValue = new ColumnHeader();
            buttonClose = new Button();
            SuspendLayout();

            columnHeaderName.Text = "Detail";
            columnHeaderName.Width = 150;
            columnHeaderValue.Text = "Value";
            columnHeaderValue.Width = 300;

            listViewDetails.Columns.AddRange(new[] { columnHeaderName, columnHeaderValue });
            listViewDetails.FullRowSelect = true;
            listViewDetails.Location = new Point(12, 12);
            listViewDetails.Name = "listViewDetails";
            listViewDetails.Size = new Size(476, 260);
            listViewDetails.View = View.Details;

            buttonClose.DialogResult = DialogResult.OK;
            buttonClose.Location = new Point(400, 282);
            buttonClose.Name = "buttonClose";
            buttonClose.Size = new Size(88, 28);
            buttonClose.Text = "Close";

            AcceptButton = buttonClose;
            CancelButton = buttonClose;
            ClientSize = new Size(500, 322);
            Controls.Add(listViewDetails);
            Controls.Add(buttonClose);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "AdUserDetails";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "User's Details";
            ResumeLayout(false);
        }
    }
}
