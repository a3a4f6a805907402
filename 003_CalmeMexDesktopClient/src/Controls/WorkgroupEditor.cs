/*
 * Displays one workgroup without allowing changes: the name box is read-only, the auto-launch box
 * ignores clicks and the template list is disabled. The second constructor fills these controls,
 * listing every known template sorted by application name and ticking those the workgroup holds.
 */
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Controls
{
    /// <summary>
    /// Shows a workgroup: its name, whether its desktop programs start at logon, and its templates.
    /// </summary>
    public class WorkgroupEditor : BaseEditorControl
    {
        private IContainer components;
        private Label labelName;
        private TextBox textBoxName;
        private CheckBox checkBoxAutoLaunch;
        private Label labelTemplates;
        private CheckedListBox checkedListBoxTemplates;

        public WorkgroupEditor()
        {
            InitializeComponent();
        }

        public WorkgroupEditor(DesktopWorkgroup workgroup, BindingList<DesktopApplicationTemplate> allTemplates) : this()
        {
            Workgroup = workgroup;
            // Flags the base editor as read-only, in line with the locked controls.
            IsReadOnly = true;
            textBoxName.Text = workgroup.Name;
            checkBoxAutoLaunch.Checked = workgroup.AutoLaunchDesktopApps;
            // Sorting works on a copy of the order, so the BindingList passed in keeps its own
            // order.
            foreach (var template in allTemplates.OrderBy(t => t.ApplicationName))
            {
                // A template is ticked when the workgroup's Templates contains it under the
                // template type's equality.
                checkedListBoxTemplates.Items.Add(template, workgroup.Templates.Contains(template));
            }
        }

        public DesktopWorkgroup Workgroup { get; }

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
            labelName = new Label();
            textBoxName = new TextBox();
            checkBoxAutoLaunch = new CheckBox();
            labelTemplates = new Label();
            checkedListBoxTemplates = new CheckedListBox();
            SuspendLayout();

            labelName.Location = new Point(8, 11);
            labelName.Size = new Size(120, 20);
            labelName.Text = "Workgroup name";
            textBoxName.Location = new Point(132, 8);
            textBoxName.Name = "textBoxName";
            textBoxName.ReadOnly = true;
            textBoxName.Size = new Size(300, 23);

            checkBoxAutoLaunch.AutoCheck = false;
            checkBoxAutoLaunch.Location = new Point(132, 40);
            checkBoxAutoLaunch.Name = "checkBoxAutoLaunch";
            checkBoxAutoLaunch.Size = new Size(300, 24);
            checkBoxAutoLaunch.Text = "Start its desktop programs at logon";

            labelTemplates.Location = new Point(8, 75);
            labelTemplates.Size = new Size(120, 20);
            labelTemplates.Text = "Templates";
            checkedListBoxTemplates.Enabled = false;
            checkedListBoxTemplates.Location = new Point(132, 72);
            checkedListBoxTemplates.Name = "checkedListBoxTemplates";
            checkedListBoxTemplates.Size = new Size(300, 200);

            Controls.AddRange(new Control[] { labelName, textBoxName, checkBoxAutoLaunch, labelTemplates, checkedListBoxTemplates });
            Name = "WorkgroupEditor";
            Size = new Size(450, 290);
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
