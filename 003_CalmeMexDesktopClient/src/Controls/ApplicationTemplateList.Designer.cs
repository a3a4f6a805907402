namespace CalmeMex.Desktop.Client.Controls
{
    partial class ApplicationTemplateList
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApplicationTemplateList));
            this.betterListView = new ComponentOwl.BetterListView.BetterListView();
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.betterListView)).BeginInit();
            this.SuspendLayout();
            // 
            // betterListView
            // 
            this.betterListView.AutoSizeItemsInDetailsView = true;
            this.betterListView.BackColor = System.Drawing.Color.FromArgb(251, 251, 251);
            this.betterListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.betterListView.Location = new System.Drawing.Point(0, 0);
            this.betterListView.MultiSelect = false;
            this.betterListView.Name = "betterListView";
            this.betterListView.Size = new System.Drawing.Size(189, 241);
            this.betterListView.TabIndex = 0;
            this.betterListView.TileSize = new System.Drawing.Size(216, 96);
            this.betterListView.View = ComponentOwl.BetterListView.BetterListViewView.List;
            this.betterListView.HitTestChanged += new ComponentOwl.BetterListView.BetterListViewHitTestChangedEventHandler(this.betterListView_HitTestChanged);
            this.betterListView.ItemActivate += new ComponentOwl.BetterListView.BetterListViewItemActivateEventHandler(this.betterListView_ItemActivate);
            this.betterListView.ItemCheck += new ComponentOwl.BetterListView.BetterListViewItemCheckEventHandler(this.betterListView_ItemCheck);
            this.betterListView.SelectedItemsChanged += new ComponentOwl.BetterListView.BetterListViewSelectedItemsChangedEventHandler(this.betterListView_SelectedItemsChanged);
            this.betterListView.ItemMouseHover += new ComponentOwl.BetterListView.BetterListViewItemMouseHoverEventHandler(this.betterListView_ItemMouseHover);
            this.betterListView.MouseClick += new System.Windows.Forms.MouseEventHandler(this.betterListView_MouseClick);
            this.betterListView.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.betterListView_MouseDoubleClick);
            // 
            // imageList
            // 
            this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
            this.imageList.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList.Images.SetKeyName(0, "Web");
            this.imageList.Images.SetKeyName(1, "Desktop");
            // 
            // ApplicationTemplateList
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.betterListView);
            this.Name = "ApplicationTemplateList";
            this.Size = new System.Drawing.Size(189, 241);
            ((System.ComponentModel.ISupportInitialize)(this.betterListView)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private ComponentOwl.BetterListView.BetterListView betterListView;
        private System.Windows.Forms.ImageList imageList;
    }
}
