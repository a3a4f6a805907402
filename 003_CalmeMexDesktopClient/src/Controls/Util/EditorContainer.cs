/*
 * Wraps one editor control in a panel with a title label on top and a button bar below, and passes
 * the button clicks out as events to its host. Setting Editor swaps the child control, which is
 * docked to fill the space between the title and the buttons. Cancel raises CancelItem and then
 * closes without asking. Hosts can also call TryClose, which asks before discarding changes the
 * editor reports, calls the editor's Closing and detaches the container from its parent.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CalmeMex.Desktop.Client.Controls.Util
{
    /// <summary>
    /// A titled panel holding one editor, with Save, Delete and Cancel buttons that raise its
    /// events; Save and Delete show only when asked for. Closing removes it from its parent.
    /// </summary>
    public class EditorContainer : UserControl
    {
        /// <summary>
        /// The editor now shown; null until Editor is set, and TryClose treats null as nothing to
        /// save or close.
        /// </summary>
        private BaseEditorControl _editor;
        private IContainer components;
        private Label labelTitle;
        private Panel panelButtons;
        private Button buttonSave;
        private Button buttonDelete;
        private Button buttonCancel;

        public EditorContainer()
        {
            InitializeComponent();
        }

        public EditorContainer(string title) : this()
        {
            labelTitle.Text = title;
        }

        public event EventHandler SaveChanges;
        public event EventHandler DeleteItem;
        public event EventHandler CancelItem;

        public BaseEditorControl Editor
        {
            get => _editor;
            set
            {
                // The old editor leaves Controls before the field changes, so replacing it keeps
                // only one editor in the panel.
                if (_editor != null)
                {
                    Controls.Remove(_editor);
                }
                _editor = value;
                if (_editor != null)
                {
                    _editor.Dock = DockStyle.Fill;
                    Controls.Add(_editor);
                    // BringToFront puts the editor first in z-order, so fill docking lays it out
                    // last and it takes only the space the title and button bar leave.
                    _editor.BringToFront();
                }
            }
        }

        public bool ShowSaveButton
        {
            get => buttonSave.Visible;
            set => buttonSave.Visible = value;
        }

        public bool ShowDeleteButton
        {
            get => buttonDelete.Visible;
            set => buttonDelete.Visible = value;
        }

        /// <summary>
        /// Closes unless the editor has unsaved changes that the user keeps; force closes anyway.
        /// </summary>
        public bool TryClose(bool force = false)
        {
            if (!force && _editor != null && _editor.IsModified)
            {
                // With Button2 as the default, Enter answers No, which keeps the editor open and
                // returns false.
                var answer = MessageBox.Show(this, $"The {labelTitle.Text.ToLowerInvariant()} has unsaved changes. Do you want to discard them?",
                    "Unsaved Changes", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
                if (answer == DialogResult.No)
                {
                    return false;
                }
            }
            // The editor's Closing runs before the container is detached, on forced closes too.
            _editor?.Closing();
            Parent?.Controls.Remove(this);
            return true;
        }

        private void buttonSave_Click(object sender, EventArgs e)
        {
            SaveChanges?.Invoke(this, EventArgs.Empty);
        }

        private void buttonDelete_Click(object sender, EventArgs e)
        {
            DeleteItem?.Invoke(this, EventArgs.Empty);
        }

        private void buttonCancel_Click(object sender, EventArgs e)
        {
            CancelItem?.Invoke(this, EventArgs.Empty);
            // CancelItem is raised before closing, so handlers still find the editor in place;
            // force skips the unsaved-changes question.
            TryClose(force: true);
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
            panelButtons = new Panel();
            buttonSave = new Button();
            buttonDelete = new Button();
            buttonCancel = new Button();
            panelButtons.SuspendLayout();
            SuspendLayout();

            labelTitle.Dock = DockStyle.Top;
            labelTitle.Font = new Font(Font.FontFamily, 12F, FontStyle.Bold);
            labelTitle.Name = "labelTitle";
            labelTitle.Padding = new Padding(8, 4, 0, 0);
            labelTitle.Size = new Size(500, 32);

            buttonSave.Location = new Point(8, 6);
            buttonSave.Name = "buttonSave";
            buttonSave.Size = new Size(88, 28);
            buttonSave.Text = "Save";
            buttonSave.Visible = false;
            buttonSave.Click += buttonSave_Click;

            buttonDelete.Location = new Point(104, 6);
            buttonDelete.Name = "buttonDelete";
            buttonDelete.Size = new Size(88, 28);
            buttonDelete.Text = "Delete";
            buttonDelete.Visible = false;
            buttonDelete.Click += buttonDelete_Click;

            buttonCancel.Location = new Point(200, 6);
            buttonCancel.Name = "buttonCancel";
            buttonCancel.Size = new Size(88, 28);
            buttonCancel.Text = "Cancel";
            buttonCancel.Click += buttonCancel_Click;

            panelButtons.Controls.AddRange(new Control[] { buttonSave, buttonDelete, buttonCancel });
            panelButtons.Dock = DockStyle.Bottom;
            panelButtons.Name = "panelButtons";
            panelButtons.Size = new Size(500, 40);

            Controls.Add(panelButtons);
            Controls.Add(labelTitle);
            Dock = DockStyle.Fill;
            Name = "EditorContainer";
            Size = new Size(500, 500);
            panelButtons.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
