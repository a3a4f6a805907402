/*
 * Lists desktop workgroups in a list view, one row per workgroup with a fixed icon, and reports
 * selection and clicks. Setting Workgroups rebuilds the rows in the order given, and there is no
 * per-item add or remove. Selection changes reach IObservable subscribers, with null when the
 * selection empties. The mouse handler stores left and right clicks, and the hit-test handler
 * confirms them before raising ItemLeftClick or ItemRightClick; repeated left clicks on one row
 * within a second are dropped.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ComponentOwl.BetterListView;
using CalmeMex.Desktop.Client.Properties;
using CalmeMex.Model.Common.DesktopClient;
using Syncfusion.Windows.Forms.Tools;
using CalmeMex.Desktop.Client.Support;


namespace CalmeMex.Desktop.Client.Controls
{
    public partial class WorkgroupList : UserControl, IObservable<DesktopWorkgroup>
    {
        // ---------------------------------------------------------------------
        // Private variables
        // ---------------------------------------------------------------------
        private IEnumerable<DesktopWorkgroup> _workgroups;
        readonly List<IObserver<DesktopWorkgroup>> _observers;
        /// <summary>
        /// The position stays -1 until the first left or right click, so the hit-test handler can't
        /// confirm a click before one has been recorded.
        /// </summary>
        private int _mouseX = -1;
        private int _mouseY = -1;
        bool _leftButton;
        /// <summary>
        /// Item and time of the last ItemLeftClick that fired, which LeftClickOnItem uses to drop
        /// repeats.
        /// </summary>
        BetterListViewItem _lastClickedItem;
        DateTime _lastClickedOn = DateTime.Now;

        // ---------------------------------------------------------------------
        // Public properties
        // ---------------------------------------------------------------------
        public IEnumerable<DesktopWorkgroup> Workgroups
        {
            set
            {
                // The sequence is enumerated once to build the rows, and later changes to it don't
                // reach the view. The getter hands back the same object, so a lazy query runs
                // again for each caller that enumerates it.
                _workgroups = value;
                betterListView.Items.Clear();
                AddWorkgroups(_workgroups);
            }
            get { return _workgroups; }
        }

        public string DisplayMember
        {
            get { return betterListView.DisplayMember; }
            set { betterListView.DisplayMember = value; }
        }

        public bool DataBindColumns
        {
            get { return betterListView.DataBindColumns; }
            set { betterListView.DataBindColumns = value; }
        }

        public bool ShowGroups
        {
            get { return betterListView.ShowGroups; }
            set { betterListView.ShowGroups = value; }
        }

        public BetterListViewGroupCollection Group { get { return betterListView.Groups; } }

        public BetterListViewView View { get { return betterListView.View; } set { betterListView.View = value; } }

        public event EventHandler<DesktopWorkgroup> ItemLeftClick;
        public event EventHandler<DesktopWorkgroup> ItemRightClick;

        // ---------------------------------------------------------------------
        // Construction
        // ---------------------------------------------------------------------
        public WorkgroupList()
        {
            // Nothing assigns Workgroups here, so it stays null and the list stays empty until a
            // caller sets it.
            InitializeComponent();

            _observers = new List<IObserver<DesktopWorkgroup>>();

            betterListView.ImageList = imageList;

        }

        public WorkgroupList(string sampleText) : this()
        {
        }

        public WorkgroupList(GroupBarItem groupBarItem) : this()
        {
            groupBarItem.Client = this;
        }

        private void AddWorkgroup( DesktopWorkgroup workgroup)
        {
            // Every row uses the same people5_32 resource image and keeps its workgroup in Tag for
            // the selection and click handlers.
            var item = new BetterListViewItem(workgroup.Name)
            {
                UseItemStyleForSubItems = false,
                Image = Resources.people5_32,
                Tag = workgroup
            };
            betterListView.Items.Add(item);
        }

        private void AddWorkgroups(IEnumerable<DesktopWorkgroup> workgroups)
        {
            if (workgroups == null) return;
                // Rows keep the sequence's own order; no sorting is applied.
                foreach (var wg in workgroups)
                {
                    AddWorkgroup(wg);
                }
        }

        private void betterListView_SelectedItemsChanged(object sender, BetterListViewSelectedItemsChangedEventArgs eventArgs)
        {
            if (eventArgs.SelectedItemsNew.Count == 0)
            {
                InformObservers(null);
                return;
            }
            // The workgroup is read straight from the newly selected row, and with MultiSelect off
            // in the designer there is at most one. A Tag that isn't a DesktopWorkgroup reaches
            // observers as null.
            var desktopWorkgroup = eventArgs.SelectedItemsNew.First().Tag as DesktopWorkgroup;
            InformObservers(desktopWorkgroup);
        }

        #region IObservable

        public IDisposable Subscribe(IObserver<DesktopWorkgroup> observer)
        {
            if (!_observers.Contains(observer))
                _observers.Add(observer);
            return new Unsubscriber<DesktopWorkgroup>(_observers, observer);
        }

        private void InformObservers(DesktopWorkgroup workgroup)
        {
            foreach (var observer in _observers)
            {
                observer.OnNext(workgroup);
            }
        }       
        #endregion

        private void betterListView_ItemMouseHover(object sender, BetterListViewItemMouseHoverEventArgs eventArgs)
        {
        }

        private void betterListView_HitTestChanged(object sender, BetterListViewHitTestChangedEventArgs eventArgs)
        {
            var hitTestInfo = eventArgs.HitTestInfoNew;

            // The hit must lie in the StretchFillBelow area of an already selected item, at
            // exactly the recorded click position. The selection is left as it is before the event
            // fires.
            if ((hitTestInfo.Locations & BetterListViewHitTestLocations.StretchFillBelow) == BetterListViewHitTestLocations.StretchFillBelow)
            {
                if (!hitTestInfo.ItemDisplay.Selected) return;

                if (hitTestInfo.MousePosition.X != _mouseX) return;

                if (hitTestInfo.MousePosition.Y != _mouseY) return;

                if (_leftButton)
                {
                    LeftClickOnItem(hitTestInfo.ItemDisplay);
                }
                else
                {
                    RightClickOnItem(hitTestInfo.ItemDisplay);
                }
            }
        }

        /// <summary>
        /// A left click on the same item within one second of the last fired click is ignored. A
        /// dropped click leaves _lastClickedOn unchanged, so clicks at 0 s, 0.5 s and 1.1 s fire at
        /// 0 s and 1.1 s.
        /// </summary>
        private void LeftClickOnItem(BetterListViewItem item)
        {
            if (ReferenceEquals(_lastClickedItem, item))
            {
                var elapsed = DateTime.Now - _lastClickedOn;
                if (elapsed.TotalSeconds < 1) return;

            }
            _lastClickedItem = item;
            _lastClickedOn = DateTime.Now;
            if (ItemLeftClick != null)
                ItemLeftClick(this, item.Tag as DesktopWorkgroup);
        }

        /// <summary>
        /// Right clicks are raised every time, with no repeat filter.
        /// </summary>
        private void RightClickOnItem(BetterListViewItem item)
        {
            if (ItemRightClick != null)
                ItemRightClick(this, item.Tag as DesktopWorkgroup);
        }

        private void betterListView_ItemCheck(object sender, BetterListViewItemCheckEventArgs eventArgs)
        {
        }

        private void betterListView_ItemActivate(object sender, BetterListViewItemActivateEventArgs eventArgs)
        {
        }

        private void betterListView_MouseClick(object sender, MouseEventArgs e)
        {
            // Middle and extra buttons are ignored, so the last left or right click stays the one
            // the hit-test handler confirms.
            if (e.Button == MouseButtons.Left || e.Button == MouseButtons.Right)
            {
                _mouseX = e.X;
                _mouseY = e.Y;
                _leftButton = e.Button == MouseButtons.Left;
            }
        }

    }
}
