/*
 * A modal dialog that hosts BasicWebBookmarkEditor for a web bookmark. InitialiseControls makes
 * two copies of the bookmark: the editor works on one, and IsModified compares it with the other.
 * Save is disabled when the dialog is read-only.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Service;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Controls
{
	public class BasicWebBookmarkDialog : Form
	{
		private DesktopBookmark _originalBookmark;
		private DesktopBookmark _bookmark;
		private MainForm _mainForm;

		private IContainer components;
		private BasicWebBookmarkEditor basicWebBookmarkEditor1;
		private DevExpress.XtraEditors.SimpleButton simpleButtonSave;
		private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
		private Panel panel1;

		public DesktopBookmark Bookmark
		{
			get { return _bookmark; }
		}
		public bool IsModified
		{
			// This depends on DesktopBookmark.Equals and is only meaningful after
			// InitialiseControls has filled both copies.
			get { return !_originalBookmark.Equals(_bookmark); }
		}

		public BasicWebBookmarkDialog()
		{
			this.InitializeComponent();
			// This assumes at least one form is already open, so it can borrow that form's icon.
			this.Icon = System.Windows.Forms.Application.OpenForms[0].Icon;
		}

		public BasicWebBookmarkDialog(DesktopBookmark bookmarkToEdit, MainForm mainForm)
			: this()
		{
			this.InitialiseControls(bookmarkToEdit, mainForm, false);
		}

		public BasicWebBookmarkDialog(DesktopBookmark bookmarkToEdit, MainForm mainForm, bool readOnly)
			: this()
		{
			this.InitialiseControls(bookmarkToEdit, mainForm, readOnly);
		}

		private void InitialiseControls(DesktopBookmark bookmarkToEdit, MainForm mainForm, bool readOnly)
		{
			_originalBookmark = new DesktopBookmark(bookmarkToEdit);
			_bookmark = new DesktopBookmark(bookmarkToEdit);
			_mainForm = mainForm;
			this.basicWebBookmarkEditor1.MainForm = this._mainForm;
			this.basicWebBookmarkEditor1.Bookmark = this._bookmark;
			// The editor is read-only when either the user data cache or the caller says so. The
			// non-short-circuit | evaluates both, and Cancel stays usable either way.
			this.basicWebBookmarkEditor1.IsReadOnly = _mainForm.BookmarkService.UserDataCache.IsReadOnly | readOnly;
			this.simpleButtonSave.Enabled = !this.basicWebBookmarkEditor1.IsReadOnly;
		}

		private void simpleButtonSave_Click(object sender, EventArgs e)
		{

		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.simpleButtonSave = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
			this.panel1 = new Panel();
			this.basicWebBookmarkEditor1 = new BasicWebBookmarkEditor();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// simpleButtonSave
			// 
			this.simpleButtonSave.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.simpleButtonSave.DialogResult = DialogResult.OK;
			this.simpleButtonSave.Location = new Point(269, 6);
			this.simpleButtonSave.Name = "simpleButtonSave";
			this.simpleButtonSave.Size = new Size(75, 23);
			this.simpleButtonSave.TabIndex = 1;
			this.simpleButtonSave.Text = "Save";
			this.simpleButtonSave.Click += new EventHandler(this.simpleButtonSave_Click);
			// 
			// simpleButtonCancel
			// 
			this.simpleButtonCancel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.simpleButtonCancel.DialogResult = DialogResult.Cancel;
			this.simpleButtonCancel.Location = new Point(350, 6);
			this.simpleButtonCancel.Name = "simpleButtonCancel";
			this.simpleButtonCancel.Size = new Size(75, 23);
			this.simpleButtonCancel.TabIndex = 2;
			this.simpleButtonCancel.Text = "Cancel";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.simpleButtonSave);
			this.panel1.Controls.Add(this.simpleButtonCancel);
			this.panel1.Dock = DockStyle.Bottom;
			this.panel1.Location = new Point(0, 283);
			this.panel1.Name = "panel1";
			this.panel1.Size = new Size(431, 38);
			this.panel1.TabIndex = 3;
			// 
			// basicWebBookmarkEditor1
			// 
			this.basicWebBookmarkEditor1.Bookmark = null;
			this.basicWebBookmarkEditor1.Dock = DockStyle.Fill;
			this.basicWebBookmarkEditor1.IsReadOnly = false;
			this.basicWebBookmarkEditor1.Location = new Point(0, 0);
			this.basicWebBookmarkEditor1.Name = "basicWebBookmarkEditor1";
			this.basicWebBookmarkEditor1.Size = new Size(431, 283);
			this.basicWebBookmarkEditor1.TabIndex = 0;
			// 
			// BasicWebBookmarkDialog
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.CancelButton = this.simpleButtonCancel;
			this.ClientSize = new Size(431, 321);
			this.ControlBox = false;
			this.Controls.Add(this.basicWebBookmarkEditor1);
			this.Controls.Add(this.panel1);
			this.MinimumSize = new Size(447, 337);
			this.Name = "BasicWebBookmarkDialog";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Edit a Web Application";
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
