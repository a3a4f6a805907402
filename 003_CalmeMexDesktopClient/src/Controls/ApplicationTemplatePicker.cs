/*
 * A modal picker that lists the main form's desktop application templates so the user can choose
 * one, which the caller reads from SelectedTemplate after an OK result. The MainForm constructor
 * builds the list from BookmarkService.AllTemplates and hands it to the list control through the
 * Templates setter. The picker closes with OK in three ways: the Select button, double-clicking an
 * item while one is selected, or a template request dialog that reports an existing template.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using CalmeMex.Desktop.Service;
using CalmeMex.Model.Common.DesktopClient;

namespace CalmeMex.Desktop.Client.Controls
{
	public class ApplicationTemplatePicker : Form
	{
		private BindingList<DesktopApplicationTemplate> _templates;
		/// <summary>
		/// Assigning this replaces the designer's SmallIcon view with LargeIcon, so it has to run
		/// after InitializeComponent, as the MainForm constructor does.
		/// </summary>
		public BindingList<DesktopApplicationTemplate> Templates { get { return _templates; } set
		{
			_templates = value;
			applicationTemplateList1.Templates = _templates;
			applicationTemplateList1.View = ComponentOwl.BetterListView.BetterListViewView.LargeIcon;
		} }

		public DesktopApplicationTemplate SelectedTemplate
		{
			get
			{
				return applicationTemplateList1.SelectedTemplate;
			}
			set { applicationTemplateList1.SelectedTemplate = value; }
		}

		private readonly MainForm _mainForm;
		private readonly IEnumerable<DesktopApplicationTemplate> _existingTemplates;

		private IContainer components;
		private ApplicationTemplateList applicationTemplateList1;
		private DevExpress.XtraEditors.SimpleButton simpleButtonSelect;
		private DevExpress.XtraEditors.SimpleButton simpleButtonCancel;
		private Panel panel1;
		private DevExpress.XtraEditors.SimpleButton simpleButtonRequestNew;

		public ApplicationTemplatePicker()
		{
			InitializeComponent();
			applicationTemplateList1.ItemDoubleClick += this.ApplicationTemplateList1_ItemDoubleClick;
		}

		private void ApplicationTemplateList1_ItemDoubleClick(object sender, DesktopApplicationTemplate e)
		{
			// A double-click with nothing selected leaves the dialog open.
			if (this.SelectedTemplate != null)
			{
				this.DialogResult = DialogResult.OK;
				this.Close();
			}
		}

		public ApplicationTemplatePicker(MainForm mainForm)
			: this()
		{
			_mainForm = mainForm;
			BindingList<DesktopApplicationTemplate> binding = new BindingList<DesktopApplicationTemplate>();
			// Request-new templates are left out of this name-sorted list; the first
			// one found is appended at the end below.
			var existing = _mainForm.BookmarkService.AllTemplates.Where(p => p.TemplateTypeId != DesktopApplicationTemplate.RequestNew).OrderBy(o => o.ApplicationName);
			if (existing != null)
			{
				binding = new BindingList<DesktopApplicationTemplate>(existing.ToList());
				this._existingTemplates = binding;
			}
			var requestNewTemplate = _mainForm.BookmarkService.AllTemplates.FirstOrDefault(p => p.TemplateTypeId == DesktopApplicationTemplate.RequestNew);
			if (requestNewTemplate != null)
			{
				binding.Add(requestNewTemplate);
			}
			Templates = binding;
			// With no templates at all, Count is 0 and Select stays disabled, so only Cancel or
			// Request Template can close the picker.
			this.simpleButtonSelect.Enabled = Templates.Count > 0;
		}

		private void simpleButtonRequestNew_Click(object sender, EventArgs e)
		{
			using (var form = new Workflow.NewTemplateRequest(_mainForm, this._existingTemplates))
			{
				var result = form.ShowDialog(this);
				// When the request dialog is cancelled but reports an ExtantTemplate, that
				// template becomes the selection and the picker closes with OK, as if the user had
				// picked it from the list.
				if (result == DialogResult.Cancel && form.ExtantTemplate != null)
				{
					this.SelectedTemplate = form.ExtantTemplate;
					this.DialogResult = DialogResult.OK;
					this.Close();
				}
			}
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
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ApplicationTemplatePicker));
			this.applicationTemplateList1 = new ApplicationTemplateList();
			this.simpleButtonSelect = new DevExpress.XtraEditors.SimpleButton();
			this.simpleButtonCancel = new DevExpress.XtraEditors.SimpleButton();
			this.panel1 = new Panel();
			this.simpleButtonRequestNew = new DevExpress.XtraEditors.SimpleButton();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// applicationTemplateList1
			// 
			this.applicationTemplateList1.DataBindColumns = false;
			this.applicationTemplateList1.DisplayMember = "";
			this.applicationTemplateList1.Dock = DockStyle.Fill;
			this.applicationTemplateList1.Location = new Point(0, 0);
			this.applicationTemplateList1.Name = "applicationTemplateList1";
			this.applicationTemplateList1.SelectedTemplate = null;
			this.applicationTemplateList1.ShowGroups = false;
			this.applicationTemplateList1.Size = new Size(292, 359);
			this.applicationTemplateList1.TabIndex = 0;
			this.applicationTemplateList1.Templates = ((BindingList<DesktopApplicationTemplate>)(resources.GetObject("applicationTemplateList1.Templates")));
			this.applicationTemplateList1.View = ComponentOwl.BetterListView.BetterListViewView.SmallIcon;
			// 
			// simpleButtonSelect
			// 
			this.simpleButtonSelect.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.simpleButtonSelect.DialogResult = DialogResult.OK;
			this.simpleButtonSelect.Location = new Point(124, 4);
			this.simpleButtonSelect.Name = "simpleButtonSelect";
			this.simpleButtonSelect.Size = new Size(75, 23);
			this.simpleButtonSelect.TabIndex = 1;
			this.simpleButtonSelect.Text = "Select";
			// 
			// simpleButtonCancel
			// 
			this.simpleButtonCancel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.simpleButtonCancel.DialogResult = DialogResult.Cancel;
			this.simpleButtonCancel.Location = new Point(205, 4);
			this.simpleButtonCancel.Name = "simpleButtonCancel";
			this.simpleButtonCancel.Size = new Size(75, 23);
			this.simpleButtonCancel.TabIndex = 2;
			this.simpleButtonCancel.Text = "Cancel";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.simpleButtonRequestNew);
			this.panel1.Controls.Add(this.simpleButtonSelect);
			this.panel1.Controls.Add(this.simpleButtonCancel);
			this.panel1.Dock = DockStyle.Bottom;
			this.panel1.Location = new Point(0, 359);
			this.panel1.Name = "panel1";
			this.panel1.Size = new Size(292, 33);
			this.panel1.TabIndex = 3;
			// 
			// simpleButtonRequestNew
			// 
			this.simpleButtonRequestNew.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.simpleButtonRequestNew.Location = new Point(12, 4);
			this.simpleButtonRequestNew.Name = "simpleButtonRequestNew";
			this.simpleButtonRequestNew.Size = new Size(106, 23);
			this.simpleButtonRequestNew.TabIndex = 3;
			this.simpleButtonRequestNew.Text = "Request Template";
			this.simpleButtonRequestNew.Click += new EventHandler(this.simpleButtonRequestNew_Click);
			// 
			// ApplicationTemplatePicker
			// 
			this.AcceptButton = this.simpleButtonSelect;
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.CancelButton = this.simpleButtonCancel;
			this.ClientSize = new Size(292, 392);
			this.ControlBox = false;
			this.Controls.Add(this.applicationTemplateList1);
			this.Controls.Add(this.panel1);
			this.MinimumSize = new Size(275, 408);
			this.Name = "ApplicationTemplatePicker";
			this.StartPosition = FormStartPosition.CenterParent;
			this.Text = "Select An Application";
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
