// Stand-in for the commercial ComponentOwl BetterListView control: items, sub-items, columns,
// groups, their bounds and the helper types the callers hand around.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace ComponentOwl.BetterListView
{
    public class BetterListViewItem : ICloneable
    {
        private BetterListViewGroup _group;
        private Font _font;
        private Color _foreColor = Color.Empty;
        private Color _backColor = Color.Empty;
        private Image _image;
        private bool _isBold;
        private CheckState _checkState;
        private bool _selected;

        private BetterListViewSubItemCollection _subItems;

        public BetterListViewItem()
        {
            _subItems = new BetterListViewSubItemCollection(this);
            _subItems.Add(new BetterListViewSubItem());
            _subItems.Changed += Invalidate;
            UseItemStyleForSubItems = true;
        }

        public BetterListViewItem(string text) : this()
        {
            Text = text;
        }

        public BetterListViewItem(string[] texts) : this(texts.Length > 0 ? texts[0] : string.Empty)
        {
            foreach (var text in texts.Skip(1))
            {
                SubItems.Add(text);
            }
        }

        public BetterListViewItem(Image image, string text) : this(text)
        {
            _image = image;
        }

        public BetterListView ListView { get; internal set; }

        /// <summary>
        /// Insertion order, kept for Unsort.
        /// </summary>
        internal int Order { get; set; } = -1;

        public int Index => ListView?.Items.IndexOf(this) ?? -1;

        public BetterListViewSubItemCollection SubItems => _subItems;

        public string Text
        {
            get => SubItems[0].Text;
            set => SubItems[0].Text = value;
        }

        public object Key
        {
            get => SubItems[0].Key;
            set => SubItems[0].Key = value;
        }

        public object Tag { get; set; }

        public Font Font
        {
            get => _font ?? ListView?.FontItems ?? Control.DefaultFont;
            set { _font = value; Invalidate(); }
        }

        public Color ForeColor
        {
            get => _foreColor;
            set { _foreColor = value; Invalidate(); }
        }

        public Color BackColor
        {
            get => _backColor;
            set { _backColor = value; Invalidate(); }
        }

        public Image Image
        {
            get => _image;
            set { _image = value; Invalidate(); }
        }

        public bool IsBold
        {
            get => _isBold;
            set { _isBold = value; Invalidate(); }
        }

        public bool UseItemStyleForSubItems { get; set; }
        public TextAlignmentHorizontal AlignHorizontal { get; set; }
        public TextAlignmentVertical AlignVertical { get; set; }
        public BetterListViewImageAlignmentHorizontal AlignHorizontalImage { get; set; }
        public BetterListViewImageAlignmentVertical AlignVerticalImage { get; set; }

        public BetterListViewGroup Group
        {
            get => _group;
            set
            {
                if (value == _group)
                {
                    return;
                }
                if (value != null)
                {
                    value.Items.Add(this);
                }
                else
                {
                    _group.Items.Remove(this);
                }
            }
        }

        internal BetterListViewGroup GroupInternal
        {
            set { _group = value; ListView?.OnLayoutChanged(); }
        }

        public CheckState CheckState
        {
            get => _checkState;
            set
            {
                if (ListView != null)
                {
                    ListView.ChangeCheckStates(new[] { this }, value, BetterListViewCheckStateChangeMode.Program);
                }
                else
                {
                    _checkState = value;
                }
            }
        }

        internal CheckState CheckStateInternal
        {
            set => _checkState = value;
        }

        public bool Checked
        {
            get => _checkState == CheckState.Checked;
            set => CheckState = value ? CheckState.Checked : CheckState.Unchecked;
        }

        public bool Selected
        {
            get => _selected;
            set
            {
                if (value == _selected)
                {
                    return;
                }
                if (ListView == null)
                {
                    _selected = value;
                    return;
                }
                var selection = ListView.Items.Where(i => i._selected && i != this).ToList();
                if (value)
                {
                    selection.Add(this);
                }
                ListView.SetSelection(selection);
            }
        }

        internal bool SelectedInternal
        {
            set => _selected = value;
        }

        public BetterListViewAddress Address => new BetterListViewAddress(this, null);

        public BetterListViewItemBounds Bounds => ListView?.GetItemBounds(this) ?? new BetterListViewItemBounds();

        public void Invalidate()
        {
            ListView?.OnLayoutChanged();
        }

        internal Font DrawFont => IsBold ? new Font(Font, Font.Style | FontStyle.Bold) : Font;

        public virtual object Clone()
        {
            var clone = (BetterListViewItem)MemberwiseClone();
            clone.ListView = null;
            clone._group = null;
            clone._selected = false;
            clone.Order = -1;
            clone._subItems = new BetterListViewSubItemCollection(clone);
            foreach (var subItem in SubItems)
            {
                clone._subItems.Add((BetterListViewSubItem)subItem.Clone());
            }
            clone._subItems.Changed += clone.Invalidate;
            return clone;
        }

        public override string ToString()
        {
            return Text;
        }
    }

    public class BetterListViewSubItem : ICloneable
    {
        private string _text = string.Empty;
        private Image _image;
        private Font _font;

        public BetterListViewSubItem()
        {
        }

        public BetterListViewSubItem(string text)
        {
            _text = text ?? string.Empty;
        }

        public BetterListViewItem Item { get; internal set; }

        public int Index => Item?.SubItems.IndexOf(this) ?? -1;

        public string Text
        {
            get => _text;
            set { _text = value ?? string.Empty; Item?.Invalidate(); }
        }

        /// <summary>
        /// The sort key; the text is used when it is not set.
        /// </summary>
        public object Key { get; set; }

        public Image Image
        {
            get => _image;
            set { _image = value; Item?.Invalidate(); }
        }

        public Font Font
        {
            get => _font ?? (Index <= 0 || Item.UseItemStyleForSubItems ? Item?.Font : Item?.ListView?.FontItems) ?? Control.DefaultFont;
            set { _font = value; Item?.Invalidate(); }
        }

        public Color ForeColor { get; set; } = Color.Empty;
        public TextAlignmentHorizontal AlignHorizontal { get; set; }
        public TextAlignmentVertical AlignVertical { get; set; }
        public BetterListViewImageAlignmentHorizontal AlignHorizontalImage { get; set; }

        public object Clone()
        {
            var clone = (BetterListViewSubItem)MemberwiseClone();
            clone.Item = null;
            return clone;
        }
    }

    public class BetterListViewColumnHeader
    {
        private string _text = string.Empty;
        private int _width = 100;

        public BetterListViewColumnHeader()
        {
        }

        public BetterListViewColumnHeader(string text, int width)
        {
            _text = text;
            _width = width;
        }

        public BetterListView ListView { get; internal set; }

        public int Index => ListView?.Columns.IndexOf(this) ?? -1;

        public string Text
        {
            get => _text;
            set { _text = value; ListView?.OnLayoutChanged(); }
        }

        public int Width
        {
            get => _width;
            set { _width = Math.Max(0, value); ListView?.OnLayoutChanged(); }
        }

        /// <summary>
        /// 0 and Int32.MaxValue leave the user's resizing unbounded.
        /// </summary>
        public int MinimumWidth { get; set; }
        public int MaximumWidth { get; set; } = int.MaxValue;
        public bool AllowResize { get; set; } = true;
        public BetterListViewColumnHeaderStyle Style { get; set; } = BetterListViewColumnHeaderStyle.Sortable;
        public BetterListViewSortMethod SortMethod { get; set; }
        public TextAlignmentHorizontal AlignHorizontal { get; set; }
        public TextAlignmentVertical AlignVertical { get; set; }
        public BetterListViewImageAlignmentHorizontal AlignHorizontalImage { get; set; }
        public Image Image { get; set; }

        /// <summary>
        /// The bound property shown in this column's cells.
        /// </summary>
        public string DisplayMember { get; set; }

        /// <summary>
        /// The bound property used as the cells' sort key.
        /// </summary>
        public string ValueMember { get; set; }
    }

    public class BetterListViewGroup
    {
        private string _header = string.Empty;
        private bool _isExpanded = true;

        public BetterListViewGroup()
        {
            Items = new BetterListViewItemCollection(this);
        }

        public BetterListViewGroup(string header) : this()
        {
            _header = header;
        }

        public BetterListView ListView { get; internal set; }

        public int Index => ListView?.Groups.IndexOf(this) ?? -1;

        public BetterListViewItemCollection Items { get; }

        public string Header
        {
            get => _header;
            set { _header = value; ListView?.OnLayoutChanged(); }
        }

        public Image Image { get; set; }
        public Font Font { get; set; }
        public Color ForeColor { get; set; } = Color.Empty;
        public TextAlignmentHorizontal HeaderAlignmentHorizontal { get; set; }
        public BetterListViewImageAlignmentHorizontal HeaderAlignmentHorizontalImage { get; set; }

        public bool IsExpanded
        {
            get => _isExpanded;
            set { _isExpanded = value; ListView?.OnLayoutChanged(); }
        }

        public BetterListViewAddress Address => new BetterListViewAddress(null, this);
    }

    /// <summary>
    /// Where an item or a group stands in its list.
    /// </summary>
    public class BetterListViewAddress
    {
        internal BetterListViewAddress(BetterListViewItem item, BetterListViewGroup group)
        {
            Item = item;
            Group = group;
        }

        internal BetterListViewItem Item { get; }
        internal BetterListViewGroup Group { get; }
    }

    public class BetterListViewInsertionLocation
    {
        public BetterListViewInsertionLocation(BetterListViewAddress address, BetterListViewDropPart dropPart, int level, int offset)
        {
            Address = address;
            DropPart = dropPart;
            Level = level;
            Offset = offset;
        }

        public BetterListViewAddress Address { get; }
        public BetterListViewDropPart DropPart { get; }
        public int Level { get; }
        public int Offset { get; }
    }

    public class BetterListViewInsertionMark
    {
        public BetterListViewInsertionMark(BetterListViewInsertionLocation location, Color color, bool enabled)
        {
            Location = location;
            Color = color;
            Enabled = enabled;
        }

        public BetterListViewInsertionLocation Location { get; }
        public Color Color { get; }
        public bool Enabled { get; }
    }

    public class BetterListViewSubItemBounds
    {
        public Rectangle BoundsOuter { get; internal set; }
        public Rectangle BoundsInner { get; internal set; }
        public Rectangle BoundsImage { get; internal set; }
        public Rectangle BoundsText { get; internal set; }
    }

    public class BetterListViewItemBounds
    {
        public Rectangle BoundsOuter { get; internal set; }
        public Rectangle BoundsInner { get; internal set; }
        public Rectangle BoundsCheckBox { get; internal set; }
        public IList<BetterListViewSubItemBounds> SubItemBounds { get; internal set; } = new List<BetterListViewSubItemBounds> { new BetterListViewSubItemBounds() };
    }

    public class BetterListViewColumnHeaderBounds
    {
        public Rectangle BoundsOuter { get; internal set; }
        public Rectangle BoundsText { get; internal set; }
    }

    public class BetterListViewGroupBounds
    {
        public Rectangle BoundsOuter { get; internal set; }
        public Rectangle BoundsInner { get; internal set; }
        public Rectangle BoundsSelection { get; internal set; }
        public Rectangle BoundsExpandButton { get; internal set; }
        public Rectangle BoundsText { get; internal set; }
    }

    public class BetterListViewHitTestInfo
    {
        public BetterListViewHitTestLocations Locations { get; internal set; }
        public BetterListViewItem ItemDisplay { get; internal set; }
        public BetterListViewSubItem SubItemDisplay { get; internal set; }
        public BetterListViewColumnHeader ColumnHeader { get; internal set; }
        public BetterListViewGroup Group { get; internal set; }
        public Point MousePosition { get; internal set; }
    }

    /// <summary>
    /// What a drag of items out of a list carries.
    /// </summary>
    public class BetterListViewItemDragData
    {
        public BetterListViewItemDragData(BetterListView source, IEnumerable<BetterListViewItem> items)
        {
            DragSourceName = source.Name;
            DragSourceID = source.DragSourceID;
            Items = new BetterListViewElementCollection<BetterListViewItem>();
            foreach (var item in items)
            {
                Items.AddDetached(item);
            }
        }

        public string DragSourceName { get; }
        public string DragSourceID { get; }
        public BetterListViewElementCollection<BetterListViewItem> Items { get; }
    }

    /// <summary>
    /// Orders items by the sort list: each sorted column's sub-item key (its text when no key is
    /// set), in the column's order.
    /// </summary>
    public class BetterListViewItemComparer : IComparer<BetterListViewItem>, IComparer
    {
        private List<BetterListViewSortInfo> _sortList = new List<BetterListViewSortInfo>();
        private IList<BetterListViewColumnHeader> _columns = new List<BetterListViewColumnHeader>();

        public virtual void SetSortList(IEnumerable<BetterListViewSortInfo> sortList, IEnumerable<BetterListViewColumnHeader> columns, bool defaultOrder)
        {
            _sortList = sortList.ToList();
            _columns = columns.ToList();
        }

        public virtual int Compare(BetterListViewItem itemA, BetterListViewItem itemB)
        {
            foreach (var sortInfo in _sortList)
            {
                var result = CompareSubItems(SubItemAt(itemA, sortInfo.ColumnIndex), SubItemAt(itemB, sortInfo.ColumnIndex), MethodOf(sortInfo.ColumnIndex));
                if (result != 0)
                {
                    return sortInfo.OrderAscending ? result : -result;
                }
            }
            return 0;
        }

        int IComparer.Compare(object x, object y)
        {
            return Compare((BetterListViewItem)x, (BetterListViewItem)y);
        }

        private BetterListViewSortMethod MethodOf(int columnIndex)
        {
            return columnIndex < _columns.Count ? _columns[columnIndex].SortMethod : BetterListViewSortMethod.Auto;
        }

        private static BetterListViewSubItem SubItemAt(BetterListViewItem item, int index)
        {
            return index < item.SubItems.Count ? item.SubItems[index] : null;
        }

        protected virtual int CompareSubItems(BetterListViewSubItem subItemA, BetterListViewSubItem subItemB, BetterListViewSortMethod method)
        {
            var keyA = subItemA?.Key ?? subItemA?.Text ?? string.Empty;
            var keyB = subItemB?.Key ?? subItemB?.Text ?? string.Empty;
            if (keyA is string textA && keyB is string textB)
            {
                if (method == BetterListViewSortMethod.NumericThenLexicographic
                    && double.TryParse(textA, out var numberA) && double.TryParse(textB, out var numberB))
                {
                    return numberA.CompareTo(numberB);
                }
                return string.Compare(textA, textB, StringComparison.CurrentCultureIgnoreCase);
            }
            if (keyA.GetType() == keyB.GetType() && keyA is IComparable comparable)
            {
                return comparable.CompareTo(keyB);
            }
            return string.Compare(keyA.ToString(), keyB.ToString(), StringComparison.CurrentCultureIgnoreCase);
        }
    }
}
