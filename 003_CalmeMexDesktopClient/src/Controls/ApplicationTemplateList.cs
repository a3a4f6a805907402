/*
 * Shows desktop application templates as rows of a list view and reports what the user does with
 * them. Each row carries its template in Tag, and selection, removal and the click events read it
 * back from there. The Templates setter rebuilds every row, while AddTemplate and RemoveTemplate
 * keep the list and the rows in step one item at a time. Selection changes go to IObservable
 * subscribers. The mouse handler records each click, and the hit-test handler confirms it before
 * ItemLeftClick or ItemRightClick fires; a double click raises ItemDoubleClick.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ComponentOwl.BetterListView;
using Syncfusion.Windows.Forms.Tools;
using CalmeMex.Model.Common.DesktopClient;
using CalmeMex.Desktop.Client.Support;

namespace CalmeMex.Desktop.Client.Controls
{
    public partial class ApplicationTemplateList : UserControl, IObservable<DesktopApplicationTemplate>
    {
        // ---------------------------------------------------------------------
        // Private variables
        // ---------------------------------------------------------------------
        private BindingList<DesktopApplicationTemplate> _templates;
        /// <summary>
        /// Subscribers registered through Subscribe. Each one receives every selection change,
        /// including null when the selection empties.
        /// </summary>
        readonly List<IObserver<DesktopApplicationTemplate>> _observers;
        /// <summary>
        /// Position of the last left or right click, as stored by betterListView_MouseClick. It
        /// stays -1 until the first such click, so no hit inside the control can match it before
        /// then.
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
        public BindingList<DesktopApplicationTemplate> Templates
        {
            set
            {
                // The rows are built from this list once. Later changes made directly to the
                // BindingList don't show until Templates is set again or AddTemplate or
                // RemoveTemplate is used.
                _templates = value;
                betterListView.Items.Clear();
                AddTemplates(_templates);
            }
            get {return _templates; }
        }

        /// <summary>
        /// DisplayMember, DataBindColumns, ShowGroups, Group and View pass straight through to the
        /// inner list view and hold no state of their own.
        /// </summary>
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

        public DesktopApplicationTemplate SelectedTemplate
        {
            // The designer turns MultiSelect off, so the first selected item is the only one. The
            // getter returns null when nothing is selected.
            get { return betterListView.SelectedItems.Any() ? betterListView.SelectedItems.First().Tag as DesktopApplicationTemplate : null; }
            set
            {

                // Clearing first leaves at most one row selected, and null ends there with an
                // empty selection. Any other value must equal, by Equals, some row's template,
                // because First throws InvalidOperationException when none matches.
                betterListView.SelectedItems.Clear();
                if (value == null) return;
                betterListView.Items.First(p => (p.Tag as DesktopApplicationTemplate).Equals(value)).Selected = true;
            }
        }

        public BetterListViewGroupCollection Group {get { return betterListView.Groups; } }

        public BetterListViewView View { get { return betterListView.View; } set { betterListView.View = value; } }

        public event EventHandler<DesktopApplicationTemplate> ItemLeftClick;
        public event EventHandler<DesktopApplicationTemplate> ItemRightClick;
        public event EventHandler<DesktopApplicationTemplate> ItemDoubleClick;

        // ---------------------------------------------------------------------
        // Construction
        // ---------------------------------------------------------------------
        public ApplicationTemplateList()
        {
            // InitializeComponent must run before Templates is set, because the setter clears and
            // fills betterListView.
            InitializeComponent();
            Templates = new BindingList<DesktopApplicationTemplate>();

            _observers = new List<IObserver<DesktopApplicationTemplate>>();

            betterListView.ImageList = imageList;

        }

        public ApplicationTemplateList(string sampleText) : this()
        {
        }

        public ApplicationTemplateList(GroupBarItem groupBarItem) : this()
        {
            groupBarItem.Client = this;
        }

        // ---------------------------------------------------------------------
        // Public Methods
        // ---------------------------------------------------------------------

        public void AddTemplate( DesktopApplicationTemplate template)
        {
            // Membership uses Equals, and a template already listed is not shown again. The row is
            // appended at the end, outside the name order that AddTemplates applies.
            if (!Templates.Contains(template))
            {
                Templates.Add(template);
                DisplayTemplate(template);
            }
        }

        /// <summary>
        /// The row is found by comparing each row's Tag with the template. It is removed even when
        /// the template is no longer in Templates, and nothing happens when neither holds it.
        /// </summary>
        public void RemoveTemplate(DesktopApplicationTemplate template)
        {
            if (Templates.Contains(template))
                Templates.Remove(template);
            var item = betterListView.Items.FirstOrDefault(p => p.Tag.Equals(template));
            if (item != null)
                betterListView.Items.Remove(item);
        }

        // ---------------------------------------------------------------------
        // Private Methods
        // ---------------------------------------------------------------------

        private void DisplayTemplate( DesktopApplicationTemplate template)
        {
            // The row shows ApplicationName and keeps the template in Tag for SelectedTemplate,
            // RemoveTemplate and the click events.
            var item = new BetterListViewItem(template.ApplicationName)
            {
                UseItemStyleForSubItems = false,
                Image = ImageHelpers.IconImageFromTemplate(template,true) ,
                Tag = template
            };
            betterListView.Items.Add(item);
        }

        private void AddTemplates(IEnumerable<DesktopApplicationTemplate> templates)
        {
            if (templates == null) return;
                // Sorting applies to this snapshot only. The BindingList itself keeps its own
                // order, except that the "request new" template stays last, as the picker
                // puts it.
                foreach (var t in templates.OrderBy(s => s.TemplateTypeId == DesktopApplicationTemplate.RequestNew).ThenBy(s => s.ApplicationName))
                {
                    DisplayTemplate(t);
                }
        }

        private void betterListView_SelectedItemsChanged(object sender, BetterListViewSelectedItemsChangedEventArgs eventArgs)
        {
            if (eventArgs.SelectedItemsNew.Count == 0)
            {
                InformObservers(null);
                return;
            }
            InformObservers( SelectedTemplate);
        }

        #region IObservable

        public IDisposable Subscribe(IObserver<DesktopApplicationTemplate> observer)
        {
            if (!_observers.Contains(observer))
                _observers.Add(observer);
            return new Unsubscriber<DesktopApplicationTemplate>(_observers, observer);
        }

        private void InformObservers(DesktopApplicationTemplate template)
        {
            foreach (var observer in _observers)
            {
                observer.OnNext(template);
            }
        }       
        #endregion

        private void betterListView_ItemMouseHover(object sender, BetterListViewItemMouseHoverEventArgs eventArgs)
        {
        }

        /// <summary>
        /// A click counts only when the hit lies in an item's StretchFillBelow area, that item is
        /// already selected and the mouse sits exactly where the click was recorded. For example, a
        /// left click at (40, 12) stores 40, 12 and true; a later hit at (40, 12) on that selected
        /// row raises ItemLeftClick, while a hit at (41, 12) does nothing.
        /// </summary>
        private void betterListView_HitTestChanged(object sender, BetterListViewHitTestChangedEventArgs eventArgs)
        {
            var hitTestInfo = eventArgs.HitTestInfoNew;

            if ((hitTestInfo.Locations & BetterListViewHitTestLocations.StretchFillBelow) == BetterListViewHitTestLocations.StretchFillBelow)
            {
                if (!hitTestInfo.ItemDisplay.Selected) return;

                if (hitTestInfo.MousePosition.X != _mouseX) return;

                if (hitTestInfo.MousePosition.Y != _mouseY) return;

                // The row is made the only selection again before the event fires, so
                // SelectedTemplate matches the template passed to handlers.
                betterListView.SelectedItems.Clear();
                betterListView.SelectedItems.Add(hitTestInfo.ItemDisplay);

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
        /// Repeats are measured from the last click that fired, because a dropped click doesn't
        /// move _lastClickedOn. Clicks at 0 s, 0.6 s and 1.2 s on one row fire at 0 s and 1.2 s,
        /// while a click on another row always fires.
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
                ItemLeftClick(this, item.Tag as DesktopApplicationTemplate);
        }

        /// <summary>
        /// Right clicks have no repeat filter.
        /// </summary>
        private void RightClickOnItem(BetterListViewItem item)
        {
            if (ItemRightClick != null)
                ItemRightClick(this, item.Tag as DesktopApplicationTemplate);
        }

        private void betterListView_ItemCheck(object sender, BetterListViewItemCheckEventArgs eventArgs)
        {
        }

        private void betterListView_ItemActivate(object sender, BetterListViewItemActivateEventArgs eventArgs)
        {
        }

        private void betterListView_MouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left || e.Button == MouseButtons.Right)
            {
                _mouseX = e.X;
                _mouseY = e.Y;
                _leftButton = e.Button == MouseButtons.Left;
            }
        }

        private void betterListView_MouseDoubleClick(object sender, MouseEventArgs e)
        {

            // SelectedTemplate is null when no row is selected at the time of the double click.
            if (ItemDoubleClick != null)
                ItemDoubleClick(this, SelectedTemplate);
        }
    }
}
