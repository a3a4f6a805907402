namespace CalmeMex.Desktop.Client
{
    partial class MainForm
    {
        private System.ComponentModel.IContainer components;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Syncfusion.Windows.Forms.Tools.Office2013ColorTable office2013ColorTable1 = new Syncfusion.Windows.Forms.Tools.Office2013ColorTable();
            Syncfusion.Windows.Forms.Tools.ToolStripTabGroup toolStripTabGroup1 = new Syncfusion.Windows.Forms.Tools.ToolStripTabGroup();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainForm));
            this.ribbonControlAdv = new Syncfusion.Windows.Forms.Tools.RibbonControlAdv();
            this.toolStripTabItem = new Syncfusion.Windows.Forms.Tools.ToolStripTabItem();
            this.superAcceleratorMainForm = new Syncfusion.Windows.Forms.Tools.SuperAccelerator(this);
            this.backStage10 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage9 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage8 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage7 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage6 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage5 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage4 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage3 = new Syncfusion.Windows.Forms.BackStage();
            this.backStage2 = new Syncfusion.Windows.Forms.BackStage();
            this.statusBarAdv = new Syncfusion.Windows.Forms.Tools.StatusBarAdv();
            this.statusBarAdvPanelFeedback = new Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel();
            this.statusBarAdvPanelConnectionState = new Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel();
            this.statusBarAdvPanelCapsLock = new Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel();
            this.statusBarAdvPanelOnline = new Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel();
            this.notifyIcon1 = new System.Windows.Forms.NotifyIcon(this.components);
            this.contextMenuStripNotifications = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.desktopClientToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.dEMORerunStartupAppsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.showHideToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.refreshFromServerToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.usersDetailsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.exitDesktopClientToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)(this.ribbonControlAdv)).BeginInit();
            this.ribbonControlAdv.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.backStage10)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage9)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage8)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage7)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage6)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage5)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdv)).BeginInit();
            this.statusBarAdv.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelFeedback)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelConnectionState)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelCapsLock)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelOnline)).BeginInit();
            this.contextMenuStripNotifications.SuspendLayout();
            this.SuspendLayout();
            // 
            // ribbonControlAdv
            // 
            this.ribbonControlAdv.BackStageButtonAlignment = ((Syncfusion.Windows.Forms.Tools.BackButtonAlignment)(2));
            this.ribbonControlAdv.CaptionFont = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ribbonControlAdv.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.ribbonControlAdv.Header.AddMainItem(this.toolStripTabItem);
            this.ribbonControlAdv.LauncherStyle = Syncfusion.Windows.Forms.Tools.LauncherStyle.Metro;
            this.ribbonControlAdv.Location = new System.Drawing.Point(1, 1);
            this.ribbonControlAdv.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.ribbonControlAdv.MenuButtonFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ribbonControlAdv.MenuButtonText = "Home";
            this.ribbonControlAdv.MenuButtonVisible = false;
            this.ribbonControlAdv.MenuButtonWidth = 56;
            this.ribbonControlAdv.MenuColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(114)))), ((int)(((byte)(198)))));
            this.ribbonControlAdv.MinimumSize = new System.Drawing.Size(0, 115);
            this.ribbonControlAdv.Name = "ribbonControlAdv";
            office2013ColorTable1.BackStageCaptionColor = System.Drawing.Color.White;
            office2013ColorTable1.ButtonBackgroundPressed = System.Drawing.Color.Empty;
            office2013ColorTable1.ButtonBackgroundSelected = System.Drawing.Color.Empty;
            office2013ColorTable1.CaptionBackColor = System.Drawing.Color.White;
            office2013ColorTable1.CaptionForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(102)))), ((int)(((byte)(102)))), ((int)(((byte)(102)))));
            office2013ColorTable1.CheckedTabColor = System.Drawing.Color.White;
            office2013ColorTable1.CheckedTabForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(114)))), ((int)(((byte)(198)))));
            office2013ColorTable1.CloseButtonColor = System.Drawing.Color.Empty;
            office2013ColorTable1.ContextMenuBackColor = System.Drawing.Color.Empty;
            office2013ColorTable1.ContextMenuItemSelected = System.Drawing.Color.Empty;
            office2013ColorTable1.HeaderColor = System.Drawing.Color.White;
            office2013ColorTable1.HoverTabForeColor = System.Drawing.Color.Empty;
            office2013ColorTable1.LauncherBackColorSelected = System.Drawing.Color.Empty;
            office2013ColorTable1.LauncherColorNormal = System.Drawing.Color.Empty;
            office2013ColorTable1.LauncherColorSelected = System.Drawing.Color.Empty;
            office2013ColorTable1.MaximizeButtonColor = System.Drawing.Color.Empty;
            office2013ColorTable1.MinimizeButtonColor = System.Drawing.Color.Empty;
            office2013ColorTable1.PanelBackColor = System.Drawing.Color.White;
            office2013ColorTable1.RestoreButtonColor = System.Drawing.Color.Empty;
            office2013ColorTable1.RibbonPanelBorderColor = System.Drawing.Color.Empty;
            office2013ColorTable1.SelectedTabBorderColor = System.Drawing.Color.White;
            office2013ColorTable1.SelectedTabColor = System.Drawing.Color.White;
            office2013ColorTable1.SplitButtonBackgroundPressed = System.Drawing.Color.Empty;
            office2013ColorTable1.SplitButtonBackgroundSelected = System.Drawing.Color.Empty;
            office2013ColorTable1.SystemButtonBackground = System.Drawing.Color.Empty;
            office2013ColorTable1.TabBackColor = System.Drawing.Color.White;
            office2013ColorTable1.TabForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(2)))), ((int)(((byte)(34)))), ((int)(((byte)(34)))));
            office2013ColorTable1.TitleColor = System.Drawing.Color.Empty;
            office2013ColorTable1.ToolStripBackColor = System.Drawing.Color.White;
            office2013ColorTable1.ToolStripBorderColor = System.Drawing.Color.White;
            office2013ColorTable1.ToolStripItemForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(102)))), ((int)(((byte)(102)))), ((int)(((byte)(102)))));
            office2013ColorTable1.ToolStripSpliterColor = System.Drawing.Color.LightGray;
            office2013ColorTable1.UpDownButtonBackColor = System.Drawing.Color.Empty;
            this.ribbonControlAdv.Office2013ColorTable = office2013ColorTable1;
            this.ribbonControlAdv.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Silver;
            // 
            // 
            // 
            this.ribbonControlAdv.OfficeMenu.BackColor = System.Drawing.SystemColors.Control;
            this.ribbonControlAdv.OfficeMenu.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.ribbonControlAdv.OfficeMenu.Name = "OfficeMenu";
            this.ribbonControlAdv.OfficeMenu.ShowItemToolTips = true;
            this.ribbonControlAdv.OfficeMenu.Size = new System.Drawing.Size(12, 65);
            this.ribbonControlAdv.QuickPanelImageLayout = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.ribbonControlAdv.RibbonHeaderImage = Syncfusion.Windows.Forms.Tools.RibbonHeaderImage.None;
            this.ribbonControlAdv.RibbonStyle = Syncfusion.Windows.Forms.Tools.RibbonStyle.Office2013;
            this.ribbonControlAdv.SelectedTab = this.toolStripTabItem;
            this.ribbonControlAdv.ShowCaption = false;
            this.ribbonControlAdv.ShowQuickItemsDropDownButton = false;
            this.ribbonControlAdv.ShowRibbonDisplayOptionButton = true;
            this.ribbonControlAdv.Size = new System.Drawing.Size(1149, 206);
            this.ribbonControlAdv.SuperAccelerator = this.superAcceleratorMainForm;
            this.ribbonControlAdv.SystemText.QuickAccessDialogDropDownName = "Start menu";
            this.ribbonControlAdv.SystemText.RenameDisplayLabelText = "&Display Name:";
            toolStripTabGroup1.Color = System.Drawing.Color.Empty;
            toolStripTabGroup1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            toolStripTabGroup1.Name = null;
            toolStripTabGroup1.Visible = true;
            this.ribbonControlAdv.TabGroups.Add(toolStripTabGroup1);
            this.ribbonControlAdv.TabIndex = 4;
            this.ribbonControlAdv.Text = "ribbonControlAdv1";
            // 
            // toolStripTabItem
            // 
            this.toolStripTabItem.Name = "toolStripTabItem";
            // 
            // ribbonControlAdv.ribbonPanel1
            // 
            this.toolStripTabItem.Panel.Margin = new System.Windows.Forms.Padding(6, 0, 6, 0);
            this.toolStripTabItem.Panel.Name = "ribbonPanel1";
            this.toolStripTabItem.Panel.Padding = new System.Windows.Forms.Padding(0, 2, 52, 0);
            this.toolStripTabItem.Panel.ScrollPosition = 0;
            this.toolStripTabItem.Panel.TabIndex = 2;
            this.toolStripTabItem.Panel.Text = "Title";
            this.toolStripTabItem.Position = 0;
            this.toolStripTabItem.Size = new System.Drawing.Size(62, 25);
            this.toolStripTabItem.Tag = "1";
            this.toolStripTabItem.Text = "Title";
            this.toolStripTabItem.Visible = false;
            // 
            // superAcceleratorMainForm
            // 
            this.superAcceleratorMainForm.Appearance = Syncfusion.Windows.Forms.Tools.Appearance.Advanced;
            // 
            // backStage10
            // 
            this.backStage10.AllowDrop = true;
            this.backStage10.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage10.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage10.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage10.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage10.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage10.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage10.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage10.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage10.Location = new System.Drawing.Point(0, 0);
            this.backStage10.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage10.Name = "backStage10";
            this.backStage10.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage10.Size = new System.Drawing.Size(450, 462);
            this.backStage10.TabIndex = 0;
            this.backStage10.Visible = false;
            // 
            // backStage9
            // 
            this.backStage9.AllowDrop = true;
            this.backStage9.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage9.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage9.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage9.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage9.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage9.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage9.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage9.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage9.Location = new System.Drawing.Point(0, 0);
            this.backStage9.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage9.Name = "backStage9";
            this.backStage9.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage9.Size = new System.Drawing.Size(450, 462);
            this.backStage9.TabIndex = 0;
            this.backStage9.Visible = false;
            // 
            // backStage8
            // 
            this.backStage8.AllowDrop = true;
            this.backStage8.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage8.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage8.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage8.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage8.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage8.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage8.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage8.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage8.Location = new System.Drawing.Point(0, 0);
            this.backStage8.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage8.Name = "backStage8";
            this.backStage8.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage8.Size = new System.Drawing.Size(450, 462);
            this.backStage8.TabIndex = 0;
            this.backStage8.Visible = false;
            // 
            // backStage7
            // 
            this.backStage7.AllowDrop = true;
            this.backStage7.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage7.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage7.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage7.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage7.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage7.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage7.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage7.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage7.Location = new System.Drawing.Point(0, 0);
            this.backStage7.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage7.Name = "backStage7";
            this.backStage7.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage7.Size = new System.Drawing.Size(450, 462);
            this.backStage7.TabIndex = 0;
            this.backStage7.Visible = false;
            // 
            // backStage6
            // 
            this.backStage6.AllowDrop = true;
            this.backStage6.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage6.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage6.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage6.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage6.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage6.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage6.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage6.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage6.Location = new System.Drawing.Point(0, 0);
            this.backStage6.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage6.Name = "backStage6";
            this.backStage6.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage6.Size = new System.Drawing.Size(450, 462);
            this.backStage6.TabIndex = 0;
            this.backStage6.Visible = false;
            // 
            // backStage5
            // 
            this.backStage5.AllowDrop = true;
            this.backStage5.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage5.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage5.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage5.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage5.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage5.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage5.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage5.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage5.Location = new System.Drawing.Point(0, 0);
            this.backStage5.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage5.Name = "backStage5";
            this.backStage5.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage5.Size = new System.Drawing.Size(450, 462);
            this.backStage5.TabIndex = 0;
            this.backStage5.Visible = false;
            // 
            // backStage4
            // 
            this.backStage4.AllowDrop = true;
            this.backStage4.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage4.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage4.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage4.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage4.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage4.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage4.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage4.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage4.Location = new System.Drawing.Point(0, 0);
            this.backStage4.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage4.Name = "backStage4";
            this.backStage4.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage4.Size = new System.Drawing.Size(450, 462);
            this.backStage4.TabIndex = 0;
            this.backStage4.Visible = false;
            // 
            // backStage3
            // 
            this.backStage3.AllowDrop = true;
            this.backStage3.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage3.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage3.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage3.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage3.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage3.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage3.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage3.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage3.Location = new System.Drawing.Point(0, 0);
            this.backStage3.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage3.Name = "backStage3";
            this.backStage3.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage3.Size = new System.Drawing.Size(450, 462);
            this.backStage3.TabIndex = 0;
            this.backStage3.Visible = false;
            // 
            // backStage2
            // 
            this.backStage2.AllowDrop = true;
            this.backStage2.BeforeTouchSize = new System.Drawing.Size(450, 462);
            this.backStage2.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.backStage2.ChildItemSize = new System.Drawing.Size(80, 140);
            this.backStage2.CloseButtonForeColor = System.Drawing.Color.Empty;
            this.backStage2.CloseButtonHoverForeColor = System.Drawing.Color.Empty;
            this.backStage2.CloseButtonPressedForeColor = System.Drawing.Color.Empty;
            this.backStage2.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.backStage2.ItemSize = new System.Drawing.Size(190, 40);
            this.backStage2.Location = new System.Drawing.Point(0, 0);
            this.backStage2.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.backStage2.Name = "backStage2";
            this.backStage2.OfficeColorScheme = Syncfusion.Windows.Forms.Tools.ToolStripEx.ColorScheme.Managed;
            this.backStage2.Size = new System.Drawing.Size(450, 462);
            this.backStage2.TabIndex = 0;
            this.backStage2.Visible = false;
            // 
            // statusBarAdv
            // 
            this.statusBarAdv.AutoSize = true;
            this.statusBarAdv.BeforeTouchSize = new System.Drawing.Size(1143, 25);
            this.statusBarAdv.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.statusBarAdv.Controls.Add(this.statusBarAdvPanelFeedback);
            this.statusBarAdv.Controls.Add(this.statusBarAdvPanelConnectionState);
            this.statusBarAdv.Controls.Add(this.statusBarAdvPanelCapsLock);
            this.statusBarAdv.Controls.Add(this.statusBarAdvPanelOnline);
            this.statusBarAdv.CustomLayoutBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.statusBarAdv.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.statusBarAdv.Location = new System.Drawing.Point(2, 868);
            this.statusBarAdv.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.statusBarAdv.Name = "statusBarAdv";
            this.statusBarAdv.Padding = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.statusBarAdv.Size = new System.Drawing.Size(1143, 25);
            this.statusBarAdv.Spacing = new System.Drawing.Size(2, 2);
            this.statusBarAdv.TabIndex = 7;
            this.statusBarAdv.ThemesEnabled = true;
            // 
            // statusBarAdvPanelFeedback
            // 
            this.statusBarAdvPanelFeedback.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.statusBarAdvPanelFeedback.BackColor = System.Drawing.SystemColors.Control;
            this.statusBarAdvPanelFeedback.BeforeTouchSize = new System.Drawing.Size(157, 18);
            this.statusBarAdvPanelFeedback.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.statusBarAdvPanelFeedback.Location = new System.Drawing.Point(0, 2);
            this.statusBarAdvPanelFeedback.Margin = new System.Windows.Forms.Padding(0);
            this.statusBarAdvPanelFeedback.Name = "statusBarAdvPanelFeedback";
            this.statusBarAdvPanelFeedback.Size = new System.Drawing.Size(157, 18);
            this.statusBarAdvPanelFeedback.SizeToContent = true;
            this.statusBarAdvPanelFeedback.TabIndex = 0;
            this.statusBarAdvPanelFeedback.Text = "Feedback Text here";
            this.statusBarAdvPanelFeedback.ThemesEnabled = true;
            // 
            // statusBarAdvPanelConnectionState
            // 
            this.statusBarAdvPanelConnectionState.BackColor = System.Drawing.SystemColors.Control;
            this.statusBarAdvPanelConnectionState.BeforeTouchSize = new System.Drawing.Size(165, 18);
            this.statusBarAdvPanelConnectionState.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.statusBarAdvPanelConnectionState.HAlign = Syncfusion.Windows.Forms.Tools.HorzFlowAlign.Center;
            this.statusBarAdvPanelConnectionState.Location = new System.Drawing.Point(756, 2);
            this.statusBarAdvPanelConnectionState.Margin = new System.Windows.Forms.Padding(0);
            this.statusBarAdvPanelConnectionState.Name = "statusBarAdvPanelConnectionState";
            this.statusBarAdvPanelConnectionState.PreferredSize = new System.Drawing.Size(99, 16);
            this.statusBarAdvPanelConnectionState.Size = new System.Drawing.Size(165, 18);
            this.statusBarAdvPanelConnectionState.SizeToContent = true;
            this.statusBarAdvPanelConnectionState.TabIndex = 2;
            this.statusBarAdvPanelConnectionState.Text = "calmemex Connection";
            this.statusBarAdvPanelConnectionState.ThemesEnabled = true;
            this.statusBarAdvPanelConnectionState.ToolTip = "Shows if the connection to calmemex is active";
            // 
            // statusBarAdvPanelCapsLock
            // 
            this.statusBarAdvPanelCapsLock.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.statusBarAdvPanelCapsLock.BackColor = System.Drawing.SystemColors.Control;
            this.statusBarAdvPanelCapsLock.BeforeTouchSize = new System.Drawing.Size(121, 18);
            this.statusBarAdvPanelCapsLock.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.statusBarAdvPanelCapsLock.HAlign = Syncfusion.Windows.Forms.Tools.HorzFlowAlign.Center;
            this.statusBarAdvPanelCapsLock.Location = new System.Drawing.Point(923, 2);
            this.statusBarAdvPanelCapsLock.Margin = new System.Windows.Forms.Padding(0);
            this.statusBarAdvPanelCapsLock.Name = "statusBarAdvPanelCapsLock";
            this.statusBarAdvPanelCapsLock.PanelType = Syncfusion.Windows.Forms.Tools.StatusBarAdvPanelType.CapsLockInfo;
            this.statusBarAdvPanelCapsLock.Size = new System.Drawing.Size(121, 18);
            this.statusBarAdvPanelCapsLock.SizeToContent = true;
            this.statusBarAdvPanelCapsLock.TabIndex = 1;
            this.statusBarAdvPanelCapsLock.Text = "statusBarAdvPanel1";
            this.statusBarAdvPanelCapsLock.ThemesEnabled = true;
            // 
            // statusBarAdvPanelOnline
            // 
            this.statusBarAdvPanelOnline.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.statusBarAdvPanelOnline.BackColor = System.Drawing.Color.Yellow;
            this.statusBarAdvPanelOnline.BeforeTouchSize = new System.Drawing.Size(80, 18);
            this.statusBarAdvPanelOnline.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.statusBarAdvPanelOnline.HAlign = Syncfusion.Windows.Forms.Tools.HorzFlowAlign.Center;
            this.statusBarAdvPanelOnline.Location = new System.Drawing.Point(1046, 2);
            this.statusBarAdvPanelOnline.Margin = new System.Windows.Forms.Padding(0);
            this.statusBarAdvPanelOnline.Name = "statusBarAdvPanelOnline";
            this.statusBarAdvPanelOnline.Size = new System.Drawing.Size(80, 18);
            this.statusBarAdvPanelOnline.SizeToContent = true;
            this.statusBarAdvPanelOnline.TabIndex = 1;
            this.statusBarAdvPanelOnline.Text = "Unknown";
            this.statusBarAdvPanelOnline.ThemesEnabled = true;
            // 
            // notifyIcon1
            // 
            this.notifyIcon1.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info;
            this.notifyIcon1.ContextMenuStrip = this.contextMenuStripNotifications;
            this.notifyIcon1.Text = "CalmeMex\r\nLeft Click to Show / Hide\r\nRight Click for Options";
            this.notifyIcon1.Visible = true;
            this.notifyIcon1.MouseClick += new System.Windows.Forms.MouseEventHandler(this.notifyIcon1_MouseClick);
            // 
            // contextMenuStripNotifications
            // 
            this.contextMenuStripNotifications.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.contextMenuStripNotifications.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.desktopClientToolStripMenuItem,
            this.toolStripSeparator3,
            this.dEMORerunStartupAppsToolStripMenuItem,
            this.showHideToolStripMenuItem,
            this.refreshFromServerToolStripMenuItem,
            this.toolStripSeparator4,
            this.aboutToolStripMenuItem,
            this.usersDetailsToolStripMenuItem,
            this.toolStripSeparator1,
            this.exitDesktopClientToolStripMenuItem});
            this.contextMenuStripNotifications.Name = "contextMenuStripNotifications";
            this.contextMenuStripNotifications.Size = new System.Drawing.Size(328, 232);
            // 
            // desktopClientToolStripMenuItem
            // 
            this.desktopClientToolStripMenuItem.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Bold);
            this.desktopClientToolStripMenuItem.Name = "desktopClientToolStripMenuItem";
            this.desktopClientToolStripMenuItem.Size = new System.Drawing.Size(327, 30);
            this.desktopClientToolStripMenuItem.Text = "Desktop Client";
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(324, 6);
            // 
            // dEMORerunStartupAppsToolStripMenuItem
            // 
            this.dEMORerunStartupAppsToolStripMenuItem.Name = "dEMORerunStartupAppsToolStripMenuItem";
            this.dEMORerunStartupAppsToolStripMenuItem.Size = new System.Drawing.Size(327, 30);
            this.dEMORerunStartupAppsToolStripMenuItem.Text = "DEMO - Re-run Startup Apps";
            this.dEMORerunStartupAppsToolStripMenuItem.Visible = false;
            this.dEMORerunStartupAppsToolStripMenuItem.Click += new System.EventHandler(this.dEMORerunStartupAppsToolStripMenuItem_Click);
            // 
            // showHideToolStripMenuItem
            // 
            this.showHideToolStripMenuItem.Name = "showHideToolStripMenuItem";
            this.showHideToolStripMenuItem.Size = new System.Drawing.Size(327, 30);
            this.showHideToolStripMenuItem.Text = "Show / Hide";
            this.showHideToolStripMenuItem.Click += new System.EventHandler(this.showHideToolStripMenuItem_Click);
            // 
            // refreshFromServerToolStripMenuItem
            // 
            this.refreshFromServerToolStripMenuItem.Name = "refreshFromServerToolStripMenuItem";
            this.refreshFromServerToolStripMenuItem.Size = new System.Drawing.Size(327, 30);
            this.refreshFromServerToolStripMenuItem.Text = "Refresh from Server";
            this.refreshFromServerToolStripMenuItem.Click += new System.EventHandler(this.refreshFromServerToolStripMenuItem_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(324, 6);
            // 
            // aboutToolStripMenuItem
            // 
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new System.Drawing.Size(327, 30);
            this.aboutToolStripMenuItem.Text = "About Desktop Client";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
            // 
            // usersDetailsToolStripMenuItem
            // 
            this.usersDetailsToolStripMenuItem.Name = "usersDetailsToolStripMenuItem";
            this.usersDetailsToolStripMenuItem.Size = new System.Drawing.Size(327, 30);
            this.usersDetailsToolStripMenuItem.Text = "User's Details";
            this.usersDetailsToolStripMenuItem.Click += new System.EventHandler(this.usersDetailsToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(324, 6);
            // 
            // exitDesktopClientToolStripMenuItem
            // 
            this.exitDesktopClientToolStripMenuItem.Name = "exitDesktopClientToolStripMenuItem";
            this.exitDesktopClientToolStripMenuItem.Size = new System.Drawing.Size(327, 30);
            this.exitDesktopClientToolStripMenuItem.Text = "Exit Desktop Client";
            this.exitDesktopClientToolStripMenuItem.Click += new System.EventHandler(this.exitDesktopClientToolStripMenuItem_Click);
            // 
            // MainForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Borders = new System.Windows.Forms.Padding(0, 0, 0, 1);
            this.ClientSize = new System.Drawing.Size(1147, 893);
            this.Controls.Add(this.backStage10);
            this.Controls.Add(this.backStage9);
            this.Controls.Add(this.backStage8);
            this.Controls.Add(this.backStage7);
            this.Controls.Add(this.backStage6);
            this.Controls.Add(this.backStage5);
            this.Controls.Add(this.backStage4);
            this.Controls.Add(this.backStage3);
            this.Controls.Add(this.backStage2);
            this.Controls.Add(this.statusBarAdv);
            this.Controls.Add(this.ribbonControlAdv);
            this.HelpButtonImage = ((System.Drawing.Image)(resources.GetObject("$this.HelpButtonImage")));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.IsMdiContainer = true;
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.Name = "MainForm";
            this.Padding = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "CalmeMex Desktop Client";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MainForm_FormClosing);
            this.Load += new System.EventHandler(this.MainForm_Load);
            this.Resize += new System.EventHandler(this.MainForm_Resize);
            ((System.ComponentModel.ISupportInitialize)(this.ribbonControlAdv)).EndInit();
            this.ribbonControlAdv.ResumeLayout(false);
            this.ribbonControlAdv.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.backStage10)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage9)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage8)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage7)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage6)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage5)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.backStage2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdv)).EndInit();
            this.statusBarAdv.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelFeedback)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelConnectionState)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelCapsLock)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarAdvPanelOnline)).EndInit();
            this.contextMenuStripNotifications.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private Syncfusion.Windows.Forms.Tools.ToolStripTabItem toolStripTabItem;
        public Syncfusion.Windows.Forms.Tools.RibbonControlAdv ribbonControlAdv;
        private Syncfusion.Windows.Forms.Tools.StatusBarAdv statusBarAdv;
        private Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel statusBarAdvPanelFeedback;
        private Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel statusBarAdvPanelConnectionState;
        private Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel statusBarAdvPanelCapsLock;
        private Syncfusion.Windows.Forms.Tools.StatusBarAdvPanel statusBarAdvPanelOnline;
        private Syncfusion.Windows.Forms.Tools.SuperAccelerator superAcceleratorMainForm;
        private Syncfusion.Windows.Forms.BackStage backStage2;
        private Syncfusion.Windows.Forms.BackStage backStage3;
        private System.Windows.Forms.NotifyIcon notifyIcon1;
        private Syncfusion.Windows.Forms.BackStage backStage4;
        private Syncfusion.Windows.Forms.BackStage backStage5;
        private Syncfusion.Windows.Forms.BackStage backStage6;
        private Syncfusion.Windows.Forms.BackStage backStage7;
        private Syncfusion.Windows.Forms.BackStage backStage8;
        private Syncfusion.Windows.Forms.BackStage backStage9;
        private Syncfusion.Windows.Forms.BackStage backStage10;
        private System.Windows.Forms.ContextMenuStrip contextMenuStripNotifications;
        private System.Windows.Forms.ToolStripMenuItem desktopClientToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem dEMORerunStartupAppsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitDesktopClientToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem showHideToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripMenuItem refreshFromServerToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem usersDetailsToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
    }
}
