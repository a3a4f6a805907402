/*
 * A modal dialog that hosts DesktopBookmarkEditor on a copy of the bookmark, with a second copy
 * kept for the IsModified comparison. The Save click handler and FormClosing share _allowClose, so
 * the dialog stays open when Save is pressed with no template chosen. The title changes for vault
 * entries.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Desktop.Service;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Controls
{
	public class DesktopBookmarkDialog : Form
	{
		private readonly DesktopBookmark _originalBookmark;
		private readonly DesktopBookmark _bookmark;

		private IContainer components;
		private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
		private DevExpress.XtraEditors.SimpleButton simpleButtonSave;
		private DesktopBookmarkEditor desktopBookmarkEditor1;
		private Panel panel1;

		public DesktopBookmark Bookmark
		{
			get { return _bookmark; }
		}
		public bool IsModified
		{
			get { return !_originalBookmark.Equals(_bookmark); }
		}

		public DesktopBookmarkDialog()
		{
			this.InitializeComponent();
			this.Icon = System.Windows.Forms.Application.OpenForms[0].Icon;
		}

		public DesktopBookmarkDialog(DesktopBookmark bookmarkToEdit, MainForm mainForm, bool readOnly)
			: this()
		{
			// bookmarkToEdit must already have an ApplicationTemplate, because its type id is read
			// below. The editor may later leave the working copy without one, which Save checks.
			_originalBookmark = new DesktopBookmark(bookmarkToEdit);
			_bookmark = new DesktopBookmark(bookmarkToEdit);
			this.desktopBookmarkEditor1.MainForm = mainForm;
			this.desktopBookmarkEditor1.Bookmark = this._bookmark;
			this.desktopBookmarkEditor1.IsReadOnly = mainForm.BookmarkService.UserDataCache.IsReadOnly | readOnly;
			// In read-only mode, Save is hidden rather than disabled.
			this.simpleButtonSave.Visible = !this.desktopBookmarkEditor1.IsReadOnly;
			// Only vault-entry templates get the vault-entry titles; all others keep
			// the designer title.
			if (bookmarkToEdit.ApplicationTemplate.TemplateTypeId == DesktopApplicationTemplate.VaultEntry)
			{
				if (this.desktopBookmarkEditor1.IsReadOnly)
				{
					this.Text = "Viewing a Vault Entry";
				}
				else
				{
					this.Text = "Edit a Vault Entry";
				}
			}
		}
		/// <summary>
		/// The Save click sets this and FormClosing consumes it. It starts as true so that every
		/// other close goes through.
		/// </summary>
		private bool _allowClose = true;

		/// <summary>
		/// Save has DialogResult.OK, so the form starts closing after this handler runs. For
		/// example, with no template chosen, the message box shows and _allowClose becomes false.
		/// FormClosing then cancels that close and sets the flag back to true.
		/// </summary>
		private void simpleButtonSave_Click(object sender, EventArgs e)
		{
			if (_bookmark.ApplicationTemplate == null)
			{

				var caption = "No Template Selected";
				var text = "You must select an application before saving the login.";
				MessageBox.Show(this,
					text,
					caption,
					MessageBoxButtons.OK,
					MessageBoxIcon.Error);
				this._allowClose = false;
				return;
			}
			this._allowClose = true;
		}

		private void DesktopBookmarkDialog_FormClosing(object sender, FormClosingEventArgs e)
		{
			e.Cancel = !_allowClose;
			// Only the close that this Save started is stopped; Cancel still closes afterwards.
			_allowClose = true;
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
			this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonSave = new DevExpress.XtraEditors.SimpleButton();
			this.panel1 = new Panel();
			this.desktopBookmarkEditor1 = new DesktopBookmarkEditor();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// simpleButtonCancel
			// 
			this.simpleButtonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.simpleButtonCancel.DialogResult = DialogResult.Cancel;
			this.simpleButtonCancel.Location = new Point(375, 9);
			this.simpleButtonCancel.Name = "simpleButtonCancel";
			this.simpleButtonCancel.Size = new Size(75, 23);
			this.simpleButtonCancel.TabIndex = 4;
			this.simpleButtonCancel.Text = "Cancel";
			// 
			// simpleButtonSave
			// 
			this.simpleButtonSave.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.simpleButtonSave.DialogResult = DialogResult.OK;
			this.simpleButtonSave.Location = new Point(294, 9);
			this.simpleButtonSave.Name = "simpleButtonSave";
			this.simpleButtonSave.Size = new Size(75, 23);
			this.simpleButtonSave.TabIndex = 3;
			this.simpleButtonSave.Text = "Save";
			this.simpleButtonSave.Click += new EventHandler(this.simpleButtonSave_Click);
			// 
			// panel1
			// 
			this.panel1.BackColor = Color.Transparent;
			this.panel1.Controls.Add(this.simpleButtonCancel);
			this.panel1.Controls.Add(this.simpleButtonSave);
			this.panel1.Dock = DockStyle.Bottom;
			this.panel1.Location = new Point(0, 362);
			this.panel1.Name = "panel1";
			this.panel1.Size = new Size(457, 39);
			this.panel1.TabIndex = 6;
			// 
			// desktopBookmarkEditor1
			// 
			this.desktopBookmarkEditor1.Bookmark = null;
			this.desktopBookmarkEditor1.Dock = DockStyle.Fill;
			this.desktopBookmarkEditor1.Location = new Point(0, 0);
			this.desktopBookmarkEditor1.MainForm = null;
			this.desktopBookmarkEditor1.Name = "desktopBookmarkEditor1";
			this.desktopBookmarkEditor1.Size = new Size(457, 362);
			this.desktopBookmarkEditor1.TabIndex = 5;
			// 
			// DesktopBookmarkDialog
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.ClientSize = new Size(457, 401);
			this.ControlBox = false;
			this.Controls.Add(this.desktopBookmarkEditor1);
			this.Controls.Add(this.panel1);
			this.MinimumSize = new Size(473, 417);
			this.Name = "DesktopBookmarkDialog";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Edit a Desktop Application Login";
			this.FormClosing += new FormClosingEventHandler(this.DesktopBookmarkDialog_FormClosing);
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
