namespace CalmeMex.Desktop.Client
{
    partial class AdminForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (disposing && _currentEditorContainer != null)
            {
                _currentEditorContainer.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AdminForm));
            this.ribbonPanelMergeContainerAdmin = new Syncfusion.Windows.Forms.Tools.RibbonPanelMergeContainer();
            this.toolStripEx1 = new Syncfusion.Windows.Forms.Tools.ToolStripEx();
            this.toolStripButtonVault = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonAdd = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripButtonTasks = new System.Windows.Forms.ToolStripButton();
            this.splitContainerAdv1 = new Syncfusion.Windows.Forms.Tools.SplitContainerAdv();
            this.navBarControl1 = new DevExpress.XtraNavBar.NavBarControl();
            this.navBarGroupTemplates = new DevExpress.XtraNavBar.NavBarGroup();
            this.navBarGroupControlContainer2 = new DevExpress.XtraNavBar.NavBarGroupControlContainer();
            this.applicationTemplateNavigator = new CalmeMex.Desktop.Client.Controls.ApplicationTemplateList();
            this.navBarGroupControlContainer1 = new DevExpress.XtraNavBar.NavBarGroupControlContainer();
            this.workgroupListControl = new CalmeMex.Desktop.Client.Controls.WorkgroupList();
            this.navBarGroupWorkgroups = new DevExpress.XtraNavBar.NavBarGroup();
            this.ribbonPanelMergeContainerAdmin.SuspendLayout();
            this.toolStripEx1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerAdv1)).BeginInit();
            this.splitContainerAdv1.Panel1.SuspendLayout();
            this.splitContainerAdv1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.navBarControl1)).BeginInit();
            this.navBarControl1.SuspendLayout();
            this.navBarGroupControlContainer2.SuspendLayout();
            this.navBarGroupControlContainer1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ribbonPanelMergeContainerAdmin
            // 
            this.ribbonPanelMergeContainerAdmin.CaptionAlignment = Syncfusion.Windows.Forms.Tools.CaptionAlignment.Bottom;
            this.ribbonPanelMergeContainerAdmin.Controls.Add(this.toolStripEx1);
            this.ribbonPanelMergeContainerAdmin.Location = new System.Drawing.Point(576, 23);
            this.ribbonPanelMergeContainerAdmin.Name = "ribbonPanelMergeContainerAdmin";
            this.ribbonPanelMergeContainerAdmin.ScrollPosition = 0;
            this.ribbonPanelMergeContainerAdmin.ShowCaption = false;
            this.ribbonPanelMergeContainerAdmin.ShowLauncher = false;
            this.ribbonPanelMergeContainerAdmin.Size = new System.Drawing.Size(326, 95);
            this.ribbonPanelMergeContainerAdmin.TabIndex = 1;
            this.ribbonPanelMergeContainerAdmin.Text = "Administration";
            // 
            // toolStripEx1
            // 
            this.toolStripEx1.Dock = System.Windows.Forms.DockStyle.None;
            this.toolStripEx1.ForeColor = System.Drawing.Color.MidnightBlue;
            this.toolStripEx1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripEx1.Image = null;
            this.toolStripEx1.ImageScalingSize = new System.Drawing.Size(32, 32);
            this.toolStripEx1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButtonVault,
            this.toolStripSeparator1,
            this.toolStripButtonAdd,
            this.toolStripSeparator2,
            this.toolStripButtonTasks});
            this.toolStripEx1.Location = new System.Drawing.Point(0, 1);
            this.toolStripEx1.Name = "toolStripEx1";
            this.toolStripEx1.ShowCaption = false;
            this.toolStripEx1.ShowLauncher = false;
            this.toolStripEx1.Size = new System.Drawing.Size(277, 89);
            this.toolStripEx1.TabIndex = 0;
            // 
            // toolStripButtonVault
            // 
            this.toolStripButtonVault.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonVault.Image")));
            this.toolStripButtonVault.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButtonVault.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonVault.Name = "toolStripButtonVault";
            this.toolStripButtonVault.Size = new System.Drawing.Size(57, 82);
            this.toolStripButtonVault.Text = "My Vault";
            this.toolStripButtonVault.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.toolStripButtonVault.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.toolStripButtonVault.Click += new System.EventHandler(this.toolStripButtonVault_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 85);
            // 
            // toolStripButtonAdd
            // 
            this.toolStripButtonAdd.Image = global::CalmeMex.Desktop.Client.Properties.Resources.add34_32;
            this.toolStripButtonAdd.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButtonAdd.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonAdd.Name = "toolStripButtonAdd";
            this.toolStripButtonAdd.Size = new System.Drawing.Size(112, 82);
            this.toolStripButtonAdd.Text = "Add New Template";
            this.toolStripButtonAdd.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.toolStripButtonAdd.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.toolStripButtonAdd.Click += new System.EventHandler(this.toolStripButtonAdd_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 85);
            // 
            // toolStripButtonTasks
            // 
            this.toolStripButtonTasks.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButtonTasks.Image")));
            this.toolStripButtonTasks.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButtonTasks.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonTasks.Name = "toolStripButtonTasks";
            this.toolStripButtonTasks.Padding = new System.Windows.Forms.Padding(0, 10, 10, 0);
            this.toolStripButtonTasks.Size = new System.Drawing.Size(89, 82);
            this.toolStripButtonTasks.Text = "Notifications";
            this.toolStripButtonTasks.TextAlign = System.Drawing.ContentAlignment.BottomCenter;
            this.toolStripButtonTasks.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText;
            this.toolStripButtonTasks.Click += new System.EventHandler(this.toolStripButtonTasks_Click);
            // 
            // splitContainerAdv1
            // 
            this.splitContainerAdv1.BeforeTouchSize = 7;
            this.splitContainerAdv1.FixedPanel = Syncfusion.Windows.Forms.Tools.Enums.FixedPanel.Panel1;
            this.splitContainerAdv1.Location = new System.Drawing.Point(0, 0);
            this.splitContainerAdv1.Name = "splitContainerAdv1";
            // 
            // splitContainerAdv1.Panel1
            // 
            this.splitContainerAdv1.Panel1.Controls.Add(this.navBarControl1);
            this.splitContainerAdv1.Panel1MinSize = 200;
            // 
            // splitContainerAdv1.Panel2
            // 
            this.splitContainerAdv1.Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.splitContainerAdv1.Size = new System.Drawing.Size(569, 527);
            this.splitContainerAdv1.SplitterDistance = 250;
            this.splitContainerAdv1.TabIndex = 10;
            this.splitContainerAdv1.Text = "splitContainerAdv1";
            this.splitContainerAdv1.ThemesEnabled = true;
            // 
            // navBarControl1
            // 
            this.navBarControl1.ActiveGroup = this.navBarGroupTemplates;
            this.navBarControl1.Controls.Add(this.navBarGroupControlContainer2);
            this.navBarControl1.Controls.Add(this.navBarGroupControlContainer1);
            this.navBarControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.navBarControl1.Groups.AddRange(new DevExpress.XtraNavBar.NavBarGroup[] {
            this.navBarGroupTemplates,
            this.navBarGroupWorkgroups});
            this.navBarControl1.Location = new System.Drawing.Point(0, 0);
            this.navBarControl1.Name = "navBarControl1";
            this.navBarControl1.NavigationPaneMaxVisibleGroups = 2;
            this.navBarControl1.OptionsNavPane.ExpandedWidth = 250;
            this.navBarControl1.OptionsNavPane.ShowExpandButton = false;
            this.navBarControl1.OptionsNavPane.ShowOverflowButton = false;
            this.navBarControl1.OptionsNavPane.ShowOverflowPanel = false;
            this.navBarControl1.Size = new System.Drawing.Size(250, 527);
            this.navBarControl1.TabIndex = 0;
            this.navBarControl1.Text = "navBarControl1";
            this.navBarControl1.View = new DevExpress.XtraNavBar.ViewInfo.StandardSkinNavigationPaneViewInfoRegistrator("Office 2013");
            // 
            // navBarGroupTemplates
            // 
            this.navBarGroupTemplates.Caption = "Application Templates";
            this.navBarGroupTemplates.ControlContainer = this.navBarGroupControlContainer2;
            this.navBarGroupTemplates.Expanded = true;
            this.navBarGroupTemplates.GroupClientHeight = 200;
            this.navBarGroupTemplates.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer;
            this.navBarGroupTemplates.Name = "navBarGroupTemplates";
            // 
            // navBarGroupControlContainer2
            // 
            this.navBarGroupControlContainer2.Controls.Add(this.applicationTemplateNavigator);
            this.navBarGroupControlContainer2.Name = "navBarGroupControlContainer2";
            this.navBarGroupControlContainer2.Size = new System.Drawing.Size(250, 410);
            this.navBarGroupControlContainer2.TabIndex = 1;
            // 
            // applicationTemplateNavigator
            // 
            this.applicationTemplateNavigator.DataBindColumns = false;
            this.applicationTemplateNavigator.DisplayMember = "";
            this.applicationTemplateNavigator.Dock = System.Windows.Forms.DockStyle.Fill;
            this.applicationTemplateNavigator.Location = new System.Drawing.Point(0, 0);
            this.applicationTemplateNavigator.Name = "applicationTemplateNavigator";
            this.applicationTemplateNavigator.SelectedTemplate = null;
            this.applicationTemplateNavigator.ShowGroups = false;
            this.applicationTemplateNavigator.Size = new System.Drawing.Size(250, 410);
            this.applicationTemplateNavigator.TabIndex = 0;
            this.applicationTemplateNavigator.Templates = null;
            this.applicationTemplateNavigator.View = ComponentOwl.BetterListView.BetterListViewView.Details;
            // 
            // navBarGroupControlContainer1
            // 
            this.navBarGroupControlContainer1.Controls.Add(this.workgroupListControl);
            this.navBarGroupControlContainer1.Name = "navBarGroupControlContainer1";
            this.navBarGroupControlContainer1.Size = new System.Drawing.Size(250, 410);
            this.navBarGroupControlContainer1.TabIndex = 2;
            // 
            // workgroupListControl
            // 
            this.workgroupListControl.DataBindColumns = false;
            this.workgroupListControl.DisplayMember = "";
            this.workgroupListControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.workgroupListControl.Location = new System.Drawing.Point(0, 0);
            this.workgroupListControl.Name = "workgroupList";
            this.workgroupListControl.ShowGroups = false;
            this.workgroupListControl.Size = new System.Drawing.Size(250, 410);
            this.workgroupListControl.TabIndex = 0;
            this.workgroupListControl.View = ComponentOwl.BetterListView.BetterListViewView.Details;
            this.workgroupListControl.Workgroups = null;
            // 
            // navBarGroupWorkgroups
            // 
            this.navBarGroupWorkgroups.Caption = "Workgroups";
            this.navBarGroupWorkgroups.ControlContainer = this.navBarGroupControlContainer1;
            this.navBarGroupWorkgroups.GroupClientHeight = 80;
            this.navBarGroupWorkgroups.GroupStyle = DevExpress.XtraNavBar.NavBarGroupStyle.ControlContainer;
            this.navBarGroupWorkgroups.Name = "navBarGroupWorkgroups";
            // 
            // AdminForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(850, 527);
            this.Controls.Add(this.ribbonPanelMergeContainerAdmin);
            this.Controls.Add(this.splitContainerAdv1);
            this.Name = "AdminForm";
            this.Text = "AdminForm";
            this.ribbonPanelMergeContainerAdmin.ResumeLayout(false);
            this.ribbonPanelMergeContainerAdmin.PerformLayout();
            this.toolStripEx1.ResumeLayout(false);
            this.toolStripEx1.PerformLayout();
            this.splitContainerAdv1.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerAdv1)).EndInit();
            this.splitContainerAdv1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.navBarControl1)).EndInit();
            this.navBarControl1.ResumeLayout(false);
            this.navBarGroupControlContainer2.ResumeLayout(false);
            this.navBarGroupControlContainer1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private Syncfusion.Windows.Forms.Tools.RibbonPanelMergeContainer ribbonPanelMergeContainerAdmin;
        private Syncfusion.Windows.Forms.Tools.ToolStripEx toolStripEx1;
        private Syncfusion.Windows.Forms.Tools.SplitContainerAdv splitContainerAdv1;
        private System.Windows.Forms.ToolStripButton toolStripButtonVault;
        private DevExpress.XtraNavBar.NavBarControl navBarControl1;
        private DevExpress.XtraNavBar.NavBarGroup navBarGroupTemplates;
        private DevExpress.XtraNavBar.NavBarGroupControlContainer navBarGroupControlContainer2;
        private CalmeMex.Desktop.Client.Controls.ApplicationTemplateList applicationTemplateNavigator;
        private DevExpress.XtraNavBar.NavBarGroupControlContainer navBarGroupControlContainer1;
        private DevExpress.XtraNavBar.NavBarGroup navBarGroupWorkgroups;
        private CalmeMex.Desktop.Client.Controls.WorkgroupList workgroupListControl;
        private System.Windows.Forms.ToolStripButton toolStripButtonAdd;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton toolStripButtonTasks;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
    }
}
