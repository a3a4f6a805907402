/*
 * The base control for bookmark editors hosted in dialogs. It holds the main form, the bookmark
 * being edited and a read-only flag. It also offers a shared password change flow: a generator
 * form, then one or two confirmation prompts. Subclasses raise DataModified through
 * FireDataModified, and Closing is an empty virtual hook they can override.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Desktop.Client.Controls;
using CalmeMex.Desktop.Service.Helpers;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Model.Common.Models;

namespace CalmeMex.Desktop.Client.Controls
{
	public class BaseEditorControl : UserControl
	{
		public MainForm MainForm { get; set; }

		protected DesktopBookmark _bookmark;

		private IContainer components;

		public bool IsReadOnly { get; set; }

		protected DesktopBookmark OriginalBookmark { get; set; }

		public event EventHandler DataModified;

		/// <summary>
		/// The setter is private and this class never sets it, so FireDataModified raises the event
		/// only if a subclass overrides this to return true.
		/// </summary>
		public virtual bool IsModified { get; private set; }

		public BaseEditorControl()
		{
			InitializeComponent();
		}

		protected void FireDataModified()
		{
			// Handlers receive null rather than EventArgs.Empty.
			if (IsModified && DataModified != null) DataModified(this, null);
		}

		/// <summary>
		/// bookmark.ApplicationTemplate must be non-null here. The password is replaced only when
		/// the generator returns OK and ConfirmPasswordChange returns true; otherwise it is left as
		/// it was.
		/// </summary>
		protected void ChangeBookmarkPassword(DesktopBookmark bookmark)
		{
			// show the password generator
			using (var form = new PasswordGeneratorForm())
			{
				// With no policy, the generator keeps its own default settings.
				if (bookmark.ApplicationTemplate.PasswordPolicy != null)
					form.PasswordPolicy = bookmark.ApplicationTemplate.PasswordPolicy;
				var result = form.ShowDialog(this);
				if (result == DialogResult.OK)
				{
					var currentPassword = bookmark.Password;
					if (this.ConfirmPasswordChange(form.GeneratedPassword, currentPassword, bookmark.ApplicationTemplate.PasswordPolicy))
					{
						bookmark.Password = form.GeneratedPassword;
					}
				}
			}
		}

		/// <summary>
		/// An unchanged password returns true with no prompts. If the policy check fails, a warning
		/// that defaults to No comes first, and answering No returns false. A final confirmation,
		/// also defaulting to No, decides the result, and its message uses the _bookmark field's
		/// title.
		/// </summary>
		protected bool ConfirmPasswordChange(string newPassword, string oldPassword, PasswordPolicy policy)
		{
			if (newPassword == oldPassword) return true;
			string caption = null, message;
			if (policy != null && !Service.Helpers.PasswordGenerator.ValidatePassword(newPassword, policy))
			{
				caption = "Password Does Not Meet Policy";
				message = "Your password does not meet the required settings.\r\n\r\n" + policy.ToString();
				message += "\r\n\r\nAre you sure you wish to continue with this change?";
				if (MessageBox.Show(this,
					message,
					caption,
					MessageBoxButtons.YesNo,
					MessageBoxIcon.Question,
					MessageBoxDefaultButton.Button2) == DialogResult.No)
				{
					return false;
				}
			}
			caption = "Confirm Password Change";
			message = string.Format("Please confirm that you have also changed the password on '{0}' before saving.", _bookmark.Title);
			if (MessageBox.Show(this,
				message,
				caption,
				MessageBoxButtons.YesNo,
				MessageBoxIcon.Question,
				MessageBoxDefaultButton.Button2) == DialogResult.Yes)
			{
				MessageBox.Show(this, "Login's password updated.", "Update Confirmed", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return true;
			}
			else
			{
				MessageBox.Show(this, "The login's password has NOT been changed.", "Update Cancelled", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
			}
			return false;
		}

		public virtual void Closing()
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
			components = new Container();
			this.AutoScaleMode = AutoScaleMode.Font;
		}
	}
}
