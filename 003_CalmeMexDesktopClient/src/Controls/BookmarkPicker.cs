/*
 * Modal picker that lists bookmarks as 'Title' (UserName) and reports the chosen one.
 * SelectedBookmark maps the list box index back into Bookmarks by position, so the list must not
 * change after construction. The Use Login button closes with OK through its DialogResult. A
 * double-click on an entry sets a flag that FormClosing turns into OK.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Controls
{
    public class BookmarkPicker : Form
    {
        public List<DesktopBookmark> Bookmarks { get; set; }
        public DesktopBookmark SelectedBookmark
        {
            get
            {
                if (Bookmarks == null)
                {
                    return null;
                }
                if (_selectedIndex > -1)
                {
                    // Indices line up because the constructor adds one entry per bookmark, in list
                    // order.
                    return Bookmarks[_selectedIndex];
                }
                return null;
            }
        }

        private int _selectedIndex = -1;
        private bool _setResultToOk;

        private IContainer components;
        private BindingSource bindingSource1;
        private ListBox listBoxBookmarks;
        private Label label1;
        private Button buttonUseBookmark;

        public BookmarkPicker()
        {
            InitializeComponent();
            // Needs at least one open form, or indexing OpenForms throws.
            Icon = Application.OpenForms[0].Icon;  // Set the icon to the main window icon
            TopMost = true;
        }

        public BookmarkPicker(List<DesktopBookmark> bookmarks)
            : this()
        {
            Bookmarks = bookmarks;
            // The list must be non-null here.
            foreach (var bm in Bookmarks)
            {
                var txt = string.Format("'{0}' ({1})", bm.Title, bm.UserName);
                listBoxBookmarks.Items.Add(txt);
            }
        }

        private void listBoxBookmarks_SelectedIndexChanged(object sender, EventArgs e)
        {
            _selectedIndex = listBoxBookmarks.SelectedIndex;
            // An index of -1 means no selection and keeps the button disabled.
            buttonUseBookmark.Enabled = _selectedIndex > -1;
        }

        private void buttonUseBookmark_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void listBoxBookmarks_DoubleClick(object sender, EventArgs e)
        {
            _selectedIndex = listBoxBookmarks.SelectedIndex;
            if (_selectedIndex >= 0)
            {
                // The double-click path has no button DialogResult, so this flag makes FormClosing
                // set OK; a double-click with no selection leaves the form open.
                _setResultToOk = true;
                Close();
            }
        }

        private void BookmarkPicker_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (_setResultToOk)
            {
                DialogResult = DialogResult.OK;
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
            bindingSource1 = new BindingSource(components);
            listBoxBookmarks = new ListBox();
            label1 = new Label();
            buttonUseBookmark = new Button();
            ((ISupportInitialize)bindingSource1).BeginInit();
            SuspendLayout();

            listBoxBookmarks.FormattingEnabled = true;
            listBoxBookmarks.Location = new Point(16, 48);
            listBoxBookmarks.Name = "listBoxBookmarks";
            listBoxBookmarks.Size = new Size(271, 160);
            listBoxBookmarks.TabIndex = 0;
            listBoxBookmarks.SelectedIndexChanged += listBoxBookmarks_SelectedIndexChanged;
            listBoxBookmarks.DoubleClick += listBoxBookmarks_DoubleClick;

            label1.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            label1.Location = new Point(13, 13);
            label1.Name = "label1";
            label1.Size = new Size(274, 45);
            label1.TabIndex = 1;
            label1.Text = "There are multiple logins available for this application.  Please select which one should be used.";

            buttonUseBookmark.DialogResult = DialogResult.OK;
            buttonUseBookmark.Enabled = false;
            buttonUseBookmark.Location = new Point(180, 227);
            buttonUseBookmark.Name = "buttonUseBookmark";
            buttonUseBookmark.Size = new Size(107, 23);
            buttonUseBookmark.TabIndex = 2;
            buttonUseBookmark.Text = "Use Login";
            buttonUseBookmark.UseVisualStyleBackColor = true;
            buttonUseBookmark.Click += buttonUseBookmark_Click;

            AcceptButton = buttonUseBookmark;
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(299, 262);
            Controls.Add(buttonUseBookmark);
            Controls.Add(listBoxBookmarks);
            Controls.Add(label1);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "BookmarkPicker";
            StartPosition = FormStartPosition.CenterParent;
            Text = "Select Login";
            FormClosing += BookmarkPicker_FormClosing;
            ((ISupportInitialize)bindingSource1).EndInit();
            ResumeLayout(false);
        }
    }
}
