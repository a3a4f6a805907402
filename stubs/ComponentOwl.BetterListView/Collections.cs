// Stand-in for the commercial ComponentOwl BetterListView control: its element collections.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq;

namespace ComponentOwl.BetterListView
{
    /// <summary>
    /// A list of elements that tells its owner about every change.
    /// </summary>
    public class BetterListViewElementCollection<T> : Collection<T> where T : class
    {
        internal event Action Changed;

        public void AddRange(IEnumerable<T> elements)
        {
            foreach (var element in elements.ToList())
            {
                Add(element);
            }
        }

        public void InsertRange(int index, IEnumerable<T> elements)
        {
            foreach (var element in elements.ToList())
            {
                Insert(index++, element);
            }
        }

        public void RemoveRange(IEnumerable<T> elements)
        {
            foreach (var element in elements.ToList())
            {
                Remove(element);
            }
        }

        public T[] CloneToArray()
        {
            return this.Select(e => e is ICloneable c ? (T)c.Clone() : e).ToArray();
        }

        internal void AddDetached(T element)
        {
            Items.Add(element);
        }

        internal void Move(int from, int to)
        {
            var element = Items[from];
            Items.RemoveAt(from);
            Items.Insert(to, element);
            OnChanged();
        }

        internal void Reorder(IEnumerable<T> elements)
        {
            var ordered = elements.ToList();
            Items.Clear();
            ordered.ForEach(Items.Add);
            OnChanged();
        }

        protected void OnChanged()
        {
            Changed?.Invoke();
        }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            OnChanged();
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            OnChanged();
        }

        protected override void SetItem(int index, T item)
        {
            base.SetItem(index, item);
            OnChanged();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            OnChanged();
        }
    }

    /// <summary>
    /// The items of a list or of a group. A group's items join the list when the group does.
    /// </summary>
    public class BetterListViewItemCollection : BetterListViewElementCollection<BetterListViewItem>
    {
        private readonly BetterListView _listView;
        private readonly BetterListViewGroup _group;
        private int _nextOrder;

        internal BetterListViewItemCollection(BetterListView listView)
        {
            _listView = listView;
        }

        internal BetterListViewItemCollection(BetterListViewGroup group)
        {
            _group = group;
        }

        public BetterListViewItem Add(string text)
        {
            var item = new BetterListViewItem(text);
            Add(item);
            return item;
        }

        public BetterListViewItem Add(Image image, string text)
        {
            var item = new BetterListViewItem(image, text);
            Add(item);
            return item;
        }

        protected override void InsertItem(int index, BetterListViewItem item)
        {
            if (_group != null)
            {
                if (Contains(item))
                {
                    return;
                }
                item.Group?.Items.Remove(item);
                item.GroupInternal = _group;
                base.InsertItem(index, item);
                if (_group.ListView != null && item.ListView == null)
                {
                    _group.ListView.Items.Add(item);
                }
                return;
            }
            if (item.ListView == _listView)
            {
                // Joined already through its group.
                return;
            }
            item.ListView?.Items.Remove(item);
            item.ListView = _listView;
            if (item.Order < 0)
            {
                item.Order = _nextOrder++;
            }
            base.InsertItem(index, item);
        }

        protected override void RemoveItem(int index)
        {
            var item = this[index];
            if (_group != null)
            {
                item.GroupInternal = null;
            }
            else
            {
                item.Selected = false;
                item.ListView = null;
            }
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            foreach (var item in this.ToList())
            {
                if (_group != null)
                {
                    item.GroupInternal = null;
                }
                else
                {
                    item.Selected = false;
                    item.ListView = null;
                }
            }
            base.ClearItems();
        }
    }

    public class BetterListViewGroupCollection : BetterListViewElementCollection<BetterListViewGroup>
    {
        private readonly BetterListView _listView;

        internal BetterListViewGroupCollection(BetterListView listView)
        {
            _listView = listView;
        }

        public BetterListViewGroup Add(string header)
        {
            var group = new BetterListViewGroup(header);
            Add(group);
            return group;
        }

        protected override void InsertItem(int index, BetterListViewGroup group)
        {
            group.ListView = _listView;
            base.InsertItem(index, group);
            foreach (var item in group.Items.Where(i => i.ListView != _listView).ToList())
            {
                _listView.Items.Add(item);
            }
        }

        protected override void RemoveItem(int index)
        {
            this[index].ListView = null;
            base.RemoveItem(index);
        }
    }

    public class BetterListViewColumnHeaderCollection : BetterListViewElementCollection<BetterListViewColumnHeader>
    {
        private readonly BetterListView _listView;

        internal BetterListViewColumnHeaderCollection(BetterListView listView)
        {
            _listView = listView;
        }

        public BetterListViewColumnHeader Add(string text, int width)
        {
            var column = new BetterListViewColumnHeader(text, width);
            Add(column);
            return column;
        }

        protected override void InsertItem(int index, BetterListViewColumnHeader column)
        {
            column.ListView = _listView;
            base.InsertItem(index, column);
        }
    }

    /// <summary>
    /// The cells of an item; the first one holds the item's own text.
    /// </summary>
    public class BetterListViewSubItemCollection : BetterListViewElementCollection<BetterListViewSubItem>
    {
        private readonly BetterListViewItem _item;

        internal BetterListViewSubItemCollection(BetterListViewItem item)
        {
            _item = item;
        }

        public BetterListViewSubItem Add(string text)
        {
            var subItem = new BetterListViewSubItem(text);
            Add(subItem);
            return subItem;
        }

        protected override void InsertItem(int index, BetterListViewSubItem subItem)
        {
            subItem.Item = _item;
            base.InsertItem(index, subItem);
        }
    }

    /// <summary>
    /// The selected items of a list, in list order; changing it raises SelectedItemsChanged.
    /// </summary>
    public class BetterListViewSelectedItemCollection : IEnumerable<BetterListViewItem>
    {
        private readonly BetterListView _listView;

        internal BetterListViewSelectedItemCollection(BetterListView listView)
        {
            _listView = listView;
        }

        private List<BetterListViewItem> Selected => _listView.Items.Where(i => i.Selected).ToList();

        public int Count => Selected.Count;

        public BetterListViewItem this[int index] => Selected[index];

        public void Add(BetterListViewItem item)
        {
            item.Selected = true;
        }

        public void Remove(BetterListViewItem item)
        {
            item.Selected = false;
        }

        public void Clear()
        {
            _listView.SetSelection(Enumerable.Empty<BetterListViewItem>());
        }

        public IEnumerator<BetterListViewItem> GetEnumerator() => Selected.GetEnumerator();

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BetterListViewSelectedIndexCollection : IEnumerable<int>
    {
        private readonly BetterListView _listView;

        internal BetterListViewSelectedIndexCollection(BetterListView listView)
        {
            _listView = listView;
        }

        private List<int> Indices => _listView.SelectedItems.Select(i => i.Index).ToList();

        public int Count => Indices.Count;

        public int this[int index] => Indices[index];

        public void Set(IEnumerable<int> indices)
        {
            _listView.SetSelection(indices.Where(i => i >= 0 && i < _listView.Items.Count).Select(i => _listView.Items[i]));
        }

        public IEnumerator<int> GetEnumerator() => Indices.GetEnumerator();

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BetterListViewSortInfo
    {
        public BetterListViewSortInfo(int columnIndex, bool orderAscending)
        {
            ColumnIndex = columnIndex;
            OrderAscending = orderAscending;
        }

        public int ColumnIndex { get; }
        public bool OrderAscending { get; }
    }

    public class BetterListViewSortList : List<BetterListViewSortInfo>
    {
    }
}
