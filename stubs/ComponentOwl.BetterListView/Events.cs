// Stand-in for the commercial ComponentOwl BetterListView control: event arguments and handlers.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentOwl.BetterListView
{
    public delegate void BetterListViewSelectedItemsChangedEventHandler(object sender, BetterListViewSelectedItemsChangedEventArgs eventArgs);
    public delegate void BetterListViewHitTestChangedEventHandler(object sender, BetterListViewHitTestChangedEventArgs eventArgs);
    public delegate void BetterListViewItemActivateEventHandler(object sender, BetterListViewItemActivateEventArgs eventArgs);
    public delegate void BetterListViewItemCheckEventHandler(object sender, BetterListViewItemCheckEventArgs eventArgs);
    public delegate void BetterListViewItemCheckedEventHandler(object sender, BetterListViewItemCheckedEventArgs eventArgs);
    public delegate void BetterListViewCheckedItemsChangedEventHandler(object sender, BetterListViewCheckedItemsChangedEventArgs eventArgs);
    public delegate void BetterListViewItemMouseHoverEventHandler(object sender, BetterListViewItemMouseHoverEventArgs eventArgs);
    public delegate void BetterListViewLabelEditEventHandler(object sender, BetterListViewLabelEditEventArgs eventArgs);
    public delegate void BetterListViewLabelEditCancelEventHandler(object sender, BetterListViewLabelEditCancelEventArgs eventArgs);
    public delegate void BetterListViewAfterItemSortEventHandler(object sender, BetterListViewAfterItemSortEventArgs eventArgs);
    public delegate void BetterListViewColumnReorderEventHandler(object sender, BetterListViewColumnReorderEventArgs eventArgs);
    public delegate void BetterListViewColumnReorderedEventHandler(object sender, BetterListViewColumnReorderedEventArgs eventArgs);
    public delegate void BetterListViewDragDropEffectSettingEventHandler(object sender, BetterListViewDragDropEffectSettingEventArgs eventArgs);
    public delegate void BetterListViewItemDropEventHandler(object sender, BetterListViewItemDropEventArgs eventArgs);

    public class BetterListViewSelectedItemsChangedEventArgs : EventArgs
    {
        public BetterListViewSelectedItemsChangedEventArgs(IList<BetterListViewItem> selectedItemsNew)
        {
            SelectedItemsNew = new ReadOnlyCollection<BetterListViewItem>(selectedItemsNew);
        }

        public ReadOnlyCollection<BetterListViewItem> SelectedItemsNew { get; }
    }

    public class BetterListViewHitTestChangedEventArgs : EventArgs
    {
        public BetterListViewHitTestChangedEventArgs(BetterListViewHitTestInfo hitTestInfoOld, BetterListViewHitTestInfo hitTestInfoNew)
        {
            HitTestInfoOld = hitTestInfoOld;
            HitTestInfoNew = hitTestInfoNew;
        }

        public BetterListViewHitTestInfo HitTestInfoOld { get; }
        public BetterListViewHitTestInfo HitTestInfoNew { get; }
    }

    public class BetterListViewItemActivateEventArgs : EventArgs
    {
        public BetterListViewItemActivateEventArgs(BetterListViewItem item)
        {
            Item = item;
        }

        public BetterListViewItem Item { get; }
    }

    public class BetterListViewItemCheckEventArgs : EventArgs
    {
        public BetterListViewItemCheckEventArgs(BetterListViewItem item, CheckState newCheckState, BetterListViewCheckStateChangeMode checkStateChangeMode)
        {
            Item = item;
            NewCheckState = newCheckState;
            CheckStateChangeMode = checkStateChangeMode;
        }

        public BetterListViewItem Item { get; }
        public CheckState NewCheckState { get; }
        public BetterListViewCheckStateChangeMode CheckStateChangeMode { get; }
    }

    public class BetterListViewItemCheckedEventArgs : BetterListViewItemCheckEventArgs
    {
        public BetterListViewItemCheckedEventArgs(BetterListViewItem item, CheckState newCheckState, BetterListViewCheckStateChangeMode checkStateChangeMode)
            : base(item, newCheckState, checkStateChangeMode)
        {
        }
    }

    public class BetterListViewCheckedItemsChangedEventArgs : EventArgs
    {
        public BetterListViewCheckedItemsChangedEventArgs(IList<BetterListViewItem> items, CheckState newCheckState, IList<CheckState> oldCheckStates)
        {
            Items = new ReadOnlyCollection<BetterListViewItem>(items);
            NewCheckState = newCheckState;
            OldCheckStates = new ReadOnlyCollection<CheckState>(oldCheckStates);
        }

        public ReadOnlyCollection<BetterListViewItem> Items { get; }
        public CheckState NewCheckState { get; }
        public ReadOnlyCollection<CheckState> OldCheckStates { get; }
    }

    public class BetterListViewItemMouseHoverEventArgs : EventArgs
    {
        public BetterListViewItemMouseHoverEventArgs(BetterListViewItem item)
        {
            Item = item;
        }

        public BetterListViewItem Item { get; }
    }

    public class BetterListViewLabelEditEventArgs : EventArgs
    {
        public BetterListViewLabelEditEventArgs(BetterListViewSubItem subItem, string label)
        {
            SubItem = subItem;
            Label = label;
        }

        public BetterListViewSubItem SubItem { get; }
        public string Label { get; }
    }

    /// <summary>
    /// Raised before an edited label is stored; CancelEdit keeps the old text.
    /// </summary>
    public class BetterListViewLabelEditCancelEventArgs : BetterListViewLabelEditEventArgs
    {
        public BetterListViewLabelEditCancelEventArgs(BetterListViewSubItem subItem, string label) : base(subItem, label)
        {
        }

        public bool CancelEdit { get; set; }
    }

    public class BetterListViewAfterItemSortEventArgs : EventArgs
    {
        public BetterListViewAfterItemSortEventArgs(bool columnClicked)
        {
            ColumnClicked = columnClicked;
        }

        public bool ColumnClicked { get; }
    }

    public class BetterListViewColumnReorderEventArgs : EventArgs
    {
        public BetterListViewColumnReorderEventArgs(int indexSource, int indexTarget)
        {
            IndexSource = indexSource;
            IndexTarget = indexTarget;
        }

        public int IndexSource { get; }
        public int IndexTarget { get; }
        public bool Cancel { get; set; }
    }

    public class BetterListViewColumnReorderedEventArgs : EventArgs
    {
        public BetterListViewColumnReorderedEventArgs(int indexSource, int indexTarget)
        {
            IndexSource = indexSource;
            IndexTarget = indexTarget;
        }

        public int IndexSource { get; }
        public int IndexTarget { get; }
    }

    public class BetterListViewDragDropEffectSettingEventArgs : EventArgs
    {
        public BetterListViewDragDropEffectSettingEventArgs(IDataObject data, bool isItemReorder, DragDropEffects effect)
        {
            Data = data;
            IsItemReorder = isItemReorder;
            Effect = effect;
        }

        public IDataObject Data { get; }
        public bool IsItemReorder { get; }
        public DragDropEffects Effect { get; set; }
    }

    public class BetterListViewItemDropEventArgs : DragEventArgs
    {
        public BetterListViewItemDropEventArgs(DragEventArgs eventArgs, BetterListViewItem item, BetterListViewDropPart itemDropPart)
            : base(eventArgs.Data, eventArgs.KeyState, eventArgs.X, eventArgs.Y, eventArgs.AllowedEffect, eventArgs.Effect)
        {
            Item = item;
            ItemDropPart = itemDropPart;
        }

        public BetterListViewItem Item { get; }
        public BetterListViewDropPart ItemDropPart { get; }
    }

    public class BetterListViewDrawBackgroundEventArgs : EventArgs
    {
        public BetterListViewDrawBackgroundEventArgs(Graphics graphics, Rectangle backgroundBounds)
        {
            Graphics = graphics;
            BackgroundBounds = backgroundBounds;
        }

        public Graphics Graphics { get; }
        public Rectangle BackgroundBounds { get; }
    }

    public class BetterListViewDrawColumnHeaderEventArgs : EventArgs
    {
        public BetterListViewDrawColumnHeaderEventArgs(Graphics graphics, BetterListViewColumnHeader columnHeader, BetterListViewColumnHeaderBounds columnHeaderBounds)
        {
            Graphics = graphics;
            ColumnHeader = columnHeader;
            ColumnHeaderBounds = columnHeaderBounds;
        }

        public Graphics Graphics { get; }
        public BetterListViewColumnHeader ColumnHeader { get; }
        public BetterListViewColumnHeaderBounds ColumnHeaderBounds { get; }
    }

    public class BetterListViewDrawGroupEventArgs : EventArgs
    {
        public BetterListViewDrawGroupEventArgs(Graphics graphics, BetterListViewGroup group, BetterListViewGroupBounds groupBounds)
        {
            Graphics = graphics;
            Group = group;
            GroupBounds = groupBounds;
        }

        public Graphics Graphics { get; }
        public BetterListViewGroup Group { get; }
        public BetterListViewGroupBounds GroupBounds { get; }
        public bool DrawExpandButton { get; set; } = true;
        public bool DrawSeparator { get; set; } = true;
    }

    public class BetterListViewDrawItemBackgroundEventArgs : EventArgs
    {
        public BetterListViewDrawItemBackgroundEventArgs(Graphics graphics, BetterListViewItem item, BetterListViewItemBounds itemBounds)
        {
            Graphics = graphics;
            Item = item;
            ItemBounds = itemBounds;
        }

        public Graphics Graphics { get; }
        public BetterListViewItem Item { get; }
        public BetterListViewItemBounds ItemBounds { get; }
    }

    public class BetterListViewDrawItemEventArgs : BetterListViewDrawItemBackgroundEventArgs
    {
        public BetterListViewDrawItemEventArgs(Graphics graphics, BetterListViewItem item, BetterListViewItemBounds itemBounds)
            : base(graphics, item, itemBounds)
        {
        }

        public bool DrawText { get; set; } = true;
        public bool DrawImage { get; set; } = true;
        public bool DrawSelection { get; set; } = true;
    }
}
