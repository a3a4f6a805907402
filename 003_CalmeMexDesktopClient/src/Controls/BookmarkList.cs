/*
 * Shows bookmarks as coloured tiles in a list view, notifies subscribed observers of each
 * selection change, raises an event when a selected tile is left-clicked, and raises edit and
 * delete events from a right-click menu. Assigning Bookmarks rebuilds every tile and switches two
 * overlay labels: a loading message, and a message for an empty list. MainForm must be set before
 * a non-empty assignment. A click is detected in two steps. MouseClick records the button and
 * position and sets a flag. A later hit test that lands on a selected tile at exactly that
 * position then dispatches it as a left or right click.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using ComponentOwl.BetterListView;
using CalmeMex.Desktop.Client.Support;
using CalmeMex.Model.Common.DesktopClient;
using Syncfusion.Windows.Forms.Tools;

namespace CalmeMex.Desktop.Client.Controls
{
    /// <summary>
    /// Observers get OnNext with the bookmark of each new selection, or null when the selection
    /// becomes empty.
    /// </summary>
    public class BookmarkList : UserControl, IObservable<DesktopBookmark>
    {
        /// <summary>
        /// Null means nothing has been assigned yet; the Load handler checks this to decide whether
        /// to show the overlays.
        /// </summary>
        private IEnumerable<DesktopBookmark> _bookmarks;
        private bool _isReadOnly;
        private readonly List<IObserver<DesktopBookmark>> _observers;
        /// <summary>
        /// Button of the last left or right click, used by HitTestChanged to choose the click path.
        /// </summary>
        private bool _leftButton;
        private BetterListViewItem _lastClickedItem;
        /// <summary>
        /// Set by every MouseClick and cleared when a left click is dispatched, so a run of
        /// matching hit tests raises BookmarkLeftClick only once per click.
        /// </summary>
        private bool _itemClicked;

        private IContainer components;
        private BetterListView betterListView;
        private ImageList imageList;
        private ContextMenuStrip contextMenuStripEditDel;
        private ToolStripMenuItem editLoginToolStripMenuItem;
        private ToolStripMenuItem deleteLoginToolStripMenuItem;
        private Label labelLoading;
        private Label labelNoLogins;

        public BookmarkList()
        {
            InitializeComponent();

            _observers = new List<IObserver<DesktopBookmark>>();
            betterListView.ImageList = imageList;
            ShowHoverTipsOnIcons = true;
        }

        public BookmarkList(GroupBarItem groupBarItem) : this()
        {
            // Make this control the client control of the GroupBarItem instance 
            groupBarItem.Client = this;
        }

        public IEnumerable<DesktopBookmark> Bookmarks
        {
            get
            {
                return _bookmarks;
            }
            set
            {
                // Assigning null keeps the existing tiles and overlays unchanged.
                _bookmarks = value;
                if (_bookmarks == null)
                {
                    return;
                }

                betterListView.Items.Clear();

                // Materialising once lets the sequence be enumerated a single time for both adding
                // and the emptiness check; an IList is reused as it is.
                var bookmarkList = _bookmarks as IList<DesktopBookmark> ?? _bookmarks.ToList();
                // AddBookmarks throws if MainForm is unset, and the tiles have already been
                // cleared by then.
                AddBookmarks(bookmarkList);
                ClearLoadingMessage();

                // The loading label is always hidden here, while the no-logins label is shown only
                // for an empty list.
                if (bookmarkList.Any())
                {
                    ClearNoLoginsMessage();
                }
                else
                {
                    ShowNoLoginsMessage();
                }
            }
        }

        /// <summary>
        /// Client coordinates of the last left or right click, -1 before any. They are matched
        /// against hit-test positions and used to place the context menu.
        /// </summary>
        private int _mouseX = -1;
        private int _mouseY = -1;

        public MainForm MainForm { get; set; }

        public string DisplayMember
        {
            get
            {
                return betterListView.DisplayMember;
            }
            set
            {
                betterListView.DisplayMember = value;
            }
        }

        public bool DataBindColumns
        {
            get
            {
                return betterListView.DataBindColumns;
            }
            set
            {
                betterListView.DataBindColumns = value;
            }
        }

        public bool IsReadOnly
        {
            get
            {
                return _isReadOnly;
            }
            set
            {
                _isReadOnly = value;
                // Read-only disables only Delete; Edit stays available.
                deleteLoginToolStripMenuItem.Enabled = _isReadOnly == false;
            }
        }

        public bool ShowGroups
        {
            get
            {
                return betterListView.ShowGroups;
            }
            set
            {
                betterListView.ShowGroups = value;
            }
        }

        public BetterListViewGroupCollection Group
        {
            get
            {
                return betterListView.Groups;
            }
        }

        public BetterListViewView View
        {
            get
            {
                return betterListView.View;
            }
            set
            {
                betterListView.View = value;
            }
        }

        /// <summary>
        /// Tooltips appear only while this is true and View is LargeIcon; the constructor sets it
        /// to true.
        /// </summary>
        public bool ShowHoverTipsOnIcons { get; set; }

        public DesktopBookmark SelectedBookmark
        {
            get
            {
                // With MultiSelect off, at most one item is selected; a tag that is not a
                // DesktopBookmark also yields null.
                if (betterListView.SelectedItems.Count == 0)
                {
                    return null;
                }

                var item = betterListView.SelectedItems.First();
                return item.Tag as DesktopBookmark;
            }
            set
            {
                // The selection is cleared first, so assigning null leaves nothing selected.
                betterListView.SelectedItems.Clear();
                if (value == null)
                {
                    return;
                }

                if (betterListView.Items.Count > 0)
                {
                    // First throws InvalidOperationException when no tile's bookmark equals the
                    // value; matching uses DesktopBookmark.Equals.
                    betterListView.Items.First(p => 
                    {
                        var tag = p.Tag as DesktopBookmark;
                        return tag != null && tag.Equals(value);
                    }).Selected = true;
                }
            }
        }

        public Size TileSize
        {
            get
            {
                return betterListView.TileSize;
            }
            set
            {
                betterListView.TileSize = value;
            }
        }

        public event EventHandler<DesktopBookmark> BookmarkLeftClick;
        public event EventHandler<DesktopBookmark> BookmarkRightClick;
        /// <summary>
        /// Edit and Delete come from the context menu and pass the current SelectedBookmark, which
        /// may be null.
        /// </summary>
        public event EventHandler<DesktopBookmark> BookmarkEdit;
        public event EventHandler<DesktopBookmark> BookmarkDelete;

        private readonly ToolTip _toolTip = new ToolTip();
        private static readonly Font TileFont = new Font("Lato Heavy", 9);
        /// <summary>
        /// Static, so one lock is shared by every BookmarkList; it guards the test-and-clear of
        /// _itemClicked.
        /// </summary>
        private static readonly object _clickCheckLockObj = new object();

        /// <summary>
        /// Starts at construction time, so no tooltip shows during the first second. If a tip was
        /// shown at t, a hover at t+0.8 s is skipped and one at t+1.2 s shows a new tip.
        /// </summary>
        private DateTime _toolTipShownAt = DateTime.Now;
        private readonly TimeSpan _toolTipWaitPeriod = new TimeSpan(0,0,1);

        private void BookmarkList_Load(object sender, EventArgs e)
        {
            // The loading label is brought to front last, so it covers the no-logins label until
            // Bookmarks is assigned; bookmarks assigned before the first Load have set both.
            if (_bookmarks != null)
            {
                return;
            }
            ShowNoLoginsMessage();
            ShowLoadingMessage();
        }

        private void AddBookmark(DesktopBookmark bm)
        {
            var item = new BetterListViewItem(bm.Title);

            // Sets the default tile colour and the template-specific background
            item.BackColor = Color.LightGray;
            // Tiles without a template stay light grey; web templates and other templates each get
            // their own fixed colour.
            if (bm.ApplicationTemplate != null)
            {
                if (bm.ApplicationTemplate.IsWebTemplate)
                {
                    item.BackColor = Color.FromArgb(93, 134, 186);
                }
                else
                {
                    item.BackColor = Color.FromArgb(42, 92, 154);
                }
            }

            item.IsBold = true;
            item.UseItemStyleForSubItems = false;
            item.Image = ImageHelpers.IconImageFromBookmark(bm);

            item.Font = TileFont;
            item.ForeColor = Color.White;
            // Selection, click and lookup code all recover the bookmark through this Tag.
            item.Tag = bm;

            betterListView.Items.Add(item);
        }

        private void AddBookmarks(IEnumerable<DesktopBookmark> bookmarks)
        {
            if (bookmarks == null)
            {
                return;
            }

            // This check comes after the null check, so assigning null never needs MainForm.
            if (MainForm == null)
            {
                throw new ArgumentNullException("MainForm property not set");
            }

            foreach (var bm in bookmarks)
            {
                AddBookmark(bm);
            }
        }

        private void betterListView_SelectedItemsChanged(object sender, BetterListViewSelectedItemsChangedEventArgs eventArgs)
        {
            // An empty new selection is reported to observers as null.
            if (eventArgs.SelectedItemsNew.Count == 0)
            {
                InformObservers(null);
                return;
            }
            var bm = eventArgs.SelectedItemsNew.First().Tag as DesktopBookmark;
            InformObservers(bm);
        }

        /// <summary>
        /// An observer is stored once even if subscribed again, but each call returns a new
        /// Unsubscriber given the shared list.
        /// </summary>
        public IDisposable Subscribe(IObserver<DesktopBookmark> observer)
        {
            if (!_observers.Contains(observer))
            {
                _observers.Add(observer);
            }

            return new Unsubscriber<DesktopBookmark>(_observers, observer);
        }

        /// <summary>
        /// Calls are synchronous and in subscription order. An observer must not subscribe or
        /// unsubscribe inside OnNext, because List enumeration throws when the list is modified.
        /// </summary>
        private void InformObservers(DesktopBookmark bookmark)
        {
            foreach (var observer in _observers)
            {
                observer.OnNext(bookmark);
            }
        }

        private void betterListView_ItemMouseHover(object sender, BetterListViewItemMouseHoverEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Only hits on an item count. Say a click at (40,25) selects a tile: a hit test at (40,25)
        /// on that selected tile dispatches a click, (41,25) on it does nothing, and any point on
        /// an unselected tile goes to the hover tooltip.
        /// </summary>
        private void betterListView_HitTestChanged(object sender, BetterListViewHitTestChangedEventArgs eventArgs)
        {
            var hitTestInfo = eventArgs.HitTestInfoNew;
            if ((hitTestInfo.Locations & BetterListViewHitTestLocations.Item) == BetterListViewHitTestLocations.Item)
            {
                if (hitTestInfo.ItemDisplay.Selected)
                {
                    if (hitTestInfo.MousePosition.X == _mouseX)
                    {
                        if (hitTestInfo.MousePosition.Y == _mouseY)
                        {
                            if (_leftButton)
                            {
                                // LeftClickOnItem raises the event only if a MouseClick has
                                // happened since the last dispatch.
                                LeftClickOnItem(hitTestInfo.ItemDisplay);
                            }
                            else
                            {
                                // The right-click path skips the _itemClicked flag, so every
                                // matching hit test reopens the menu.
                                RightClickOnItem();
                            }
                        }
                    }
                }
                else
                {
                    TileHover(hitTestInfo.ItemDisplay, hitTestInfo);
                }
            }
        }

        private void TileHover(BetterListViewItem itemDisplay, BetterListViewHitTestInfo hitTestInfo)
        {
            // Example: with the wait period set to one second, a tip shown at t allows the next
            // one only after t+1 s.
            var shouldDisplayTip = _toolTipShownAt.Add(_toolTipWaitPeriod) < DateTime.Now;
            // ToolTips don't work very well when scrollable so disable them for anything but large icons
            if (ShowHoverTipsOnIcons && View == BetterListViewView.LargeIcon && shouldDisplayTip)
            {
                // The tip text is the second sub-item, so tiles with fewer than two sub-items get
                // no tip.
                if (itemDisplay.SubItems.Count < 2)
                {
                    return;
                }
                _toolTip.ReshowDelay = 2000;
                // Clearing any tip attached to the list view leaves only the explicit Show below,
                // which lasts 500 ms at the mouse position.
                _toolTip.SetToolTip(betterListView, "");
                _toolTip.Show(itemDisplay.SubItems[1].Text, betterListView, hitTestInfo.MousePosition, 500);

                _toolTipShownAt = DateTime.Now;
            }
        }

        private void ShowLoadingMessage()
        {
            // jumps back to the UI thread
            Invoke(new Action(() 
                =>
                {
                    labelLoading.Dock = DockStyle.Fill;
                    labelLoading.Visible = true;
                    labelLoading.BringToFront();
                }));
            Application.DoEvents();
        }

        private void ClearLoadingMessage()
        {
            Invoke(new Action(()
                =>
            {
                labelLoading.Visible = false;
            }));
            Application.DoEvents();
        }

        /// <summary>
        /// Public, so callers outside the control can show the empty-list message.
        /// </summary>
        public void ShowNoLoginsMessage()
        {
            // jumps back to the UI thread
            Invoke(new Action(()
                =>
            {
                labelNoLogins.Dock = DockStyle.Fill;
                labelNoLogins.Visible = true;
                labelNoLogins.BringToFront();
            }));
            Application.DoEvents();
        }

        private void ClearNoLoginsMessage()
        {
            Invoke(new Action(()
                =>
            {
                labelNoLogins.Visible = false;
            }));
            Application.DoEvents();
        }

        private void LeftClickOnItem(BetterListViewItem item)
        {
            // Ignore further hits until the next mouse click
            lock (_clickCheckLockObj)
            {
                if (_itemClicked == false)
                {
                    return;
                }

                _lastClickedItem = item;
                _itemClicked = false;
            }
            if (BookmarkLeftClick != null)
            {
                BookmarkLeftClick(this, item.Tag as DesktopBookmark);
            }
        }

        private void RightClickOnItem()
        {
            // betterListView fills this control from (0,0), so the coordinates recorded in its
            // client space also place the menu correctly here.
            if (SelectedBookmark != null)
            {
                contextMenuStripEditDel.Show(this, _mouseX, _mouseY);
            }
        }

        private void betterListView_ItemCheck(object sender, BetterListViewItemCheckEventArgs eventArgs)
        {
        }

        private void betterListView_ItemActivate(object sender, BetterListViewItemActivateEventArgs eventArgs)
        {
        }

        private void betterListView_MouseClick(object sender, MouseEventArgs e)
        {
            // Position and button are updated only for left and right clicks, but any button sets
            // the flag.
            if (e.Button == MouseButtons.Left || e.Button == MouseButtons.Right)
            {
                _mouseX = e.X;
                _mouseY = e.Y;
                _leftButton = e.Button == MouseButtons.Left;
            }
            _itemClicked = true;
        }

        private void editLoginToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (BookmarkEdit != null)
            {
                BookmarkEdit(this, SelectedBookmark);
            }
        }

        private void deleteLoginToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (BookmarkDelete != null)
            {
                BookmarkDelete(this, SelectedBookmark);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            if (disposing)
            {
                // _toolTip is not in components, so it is disposed separately.
                _toolTip.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// labelNoLogins is added first and so starts at the top of the z-order, with the list view
        /// at the bottom; later the labels are docked to fill and brought to front when needed.
        /// </summary>
        private void InitializeComponent()
        {
            components = new Container();
            var resources = new ComponentResourceManager(typeof(BookmarkList));
            betterListView = new BetterListView();
            imageList = new ImageList(components);
            contextMenuStripEditDel = new ContextMenuStrip(components);
            editLoginToolStripMenuItem = new ToolStripMenuItem();
            deleteLoginToolStripMenuItem = new ToolStripMenuItem();
            labelLoading = new Label();
            labelNoLogins = new Label();
            ((ISupportInitialize)betterListView).BeginInit();
            contextMenuStripEditDel.SuspendLayout();
            SuspendLayout();

            betterListView.AutoSizeItemsInDetailsView = true;
            betterListView.BackColor = Color.FromArgb(251, 251, 251);
            betterListView.Dock = DockStyle.Fill;
            betterListView.Location = new Point(0, 0);
            betterListView.MultiSelect = false;
            betterListView.Name = "betterListView";
            betterListView.Size = new Size(346, 295);
            betterListView.TabIndex = 0;
            betterListView.TileSize = new Size(216, 96);
            betterListView.View = BetterListViewView.Tile;
            betterListView.HitTestChanged += betterListView_HitTestChanged;
            betterListView.ItemActivate += betterListView_ItemActivate;
            betterListView.ItemCheck += betterListView_ItemCheck;
            betterListView.SelectedItemsChanged += betterListView_SelectedItemsChanged;
            betterListView.ItemMouseHover += betterListView_ItemMouseHover;
            betterListView.MouseClick += betterListView_MouseClick;

            imageList.ImageStream = (ImageListStreamer)resources.GetObject("imageList.ImageStream");
            imageList.TransparentColor = Color.Transparent;
            imageList.Images.SetKeyName(0, "Web");
            imageList.Images.SetKeyName(1, "Desktop");

            contextMenuStripEditDel.Items.AddRange(new ToolStripItem[] { editLoginToolStripMenuItem, deleteLoginToolStripMenuItem });
            contextMenuStripEditDel.Name = "contextMenuStripEditDel";
            contextMenuStripEditDel.Size = new Size(141, 48);

            editLoginToolStripMenuItem.Name = "editLoginToolStripMenuItem";
            editLoginToolStripMenuItem.Size = new Size(140, 22);
            editLoginToolStripMenuItem.Text = "Edit Login...";
            editLoginToolStripMenuItem.Click += editLoginToolStripMenuItem_Click;

            deleteLoginToolStripMenuItem.Name = "deleteLoginToolStripMenuItem";
            deleteLoginToolStripMenuItem.Size = new Size(140, 22);
            deleteLoginToolStripMenuItem.Text = "Delete Login";
            deleteLoginToolStripMenuItem.Click += deleteLoginToolStripMenuItem_Click;

            labelLoading.BackColor = Color.White;
            labelLoading.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, 0);
            labelLoading.Location = new Point(13, 12);
            labelLoading.Name = "labelLoading";
            labelLoading.Size = new Size(132, 109);
            labelLoading.TabIndex = 1;
            labelLoading.Text = "Fetching your logins...";
            labelLoading.TextAlign = ContentAlignment.MiddleCenter;

            labelNoLogins.BackColor = Color.White;
            labelNoLogins.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, 0);
            labelNoLogins.Location = new Point(186, 161);
            labelNoLogins.Name = "labelNoLogins";
            labelNoLogins.Size = new Size(132, 109);
            labelNoLogins.TabIndex = 2;
            labelNoLogins.Text = "Your logins will be shown here.";
            labelNoLogins.TextAlign = ContentAlignment.MiddleCenter;

            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(labelNoLogins);
            Controls.Add(labelLoading);
            Controls.Add(betterListView);
            Name = "BookmarkList";
            Size = new Size(346, 295);
            Load += BookmarkList_Load;
            ((ISupportInitialize)betterListView).EndInit();
            contextMenuStripEditDel.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
