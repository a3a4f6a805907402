// Stand-in for the commercial ComponentOwl BetterListView control: the enumerations its callers use.
using System;

namespace ComponentOwl.BetterListView
{
    public enum BetterListViewView { Details, List, SmallIcon, LargeIcon, Tile }

    public enum BetterListViewColumnReorderMode { None, Sequenced, AllSubItems, DataBinding }

    [Flags]
    public enum BetterListViewGroupHeaderBehavior
    {
        None = 0,
        FocusableByKeyboard = 1,
        SelectableFocusableByKeyboard = 3,
        FocusableByMouse = 4,
        SelectableByMouse = 8,
        DisplayHighlight = 16
    }

    /// <summary>
    /// Clickable headers sort on a click; ReadOnly headers do not react.
    /// </summary>
    [Flags]
    public enum BetterListViewColumnHeaderStyle
    {
        ReadOnly = 0,
        Clickable = 1,
        ShowSortOrder = 2,
        ClickableSort = Clickable | 4,
        Sortable = ClickableSort | ShowSortOrder
    }

    public enum BetterListViewSortMethod { Auto, Multiple, NumericThenLexicographic }

    public enum BetterListViewCheckBoxes { Hide, TwoState, ThreeState }

    public enum BetterListViewSortedColumnsRowsHighlight { Hide, SortedColumns }

    public enum BetterListViewHideSelectionMode { Hide, AllExceptFocused }

    public enum BetterListViewLabelEditActivation { Default, MouseClickOnSelected, SlowDoubleClick }

    public enum BetterListViewDropPart { Before, After, Over }

    public enum BetterListViewDragDropDisplay { Disable, Enable }

    public enum BetterListViewGridLines { None, Horizontal, Vertical, Grid }

    [Flags]
    public enum BetterListViewHitTestLocations
    {
        None = 0,
        ContentArea = 1,
        ColumnHeader = 2,
        Item = 4,
        StretchFillBelow = 8,
        Group = 16,
        CheckBox = 32,
        ExpandButton = 64
    }

    public enum BetterListViewColumnHeaderAutoResizeStyle { None, ColumnContent, HeaderSize }

    public enum BetterListViewCheckStateChangeMode { Mouse, Keyboard, Program }

    public enum TextAlignmentHorizontal { Default, Left, Center, Right }

    public enum TextAlignmentVertical { Default, Top, Middle, Bottom }

    public enum BetterListViewImageAlignmentHorizontal { Default, Left, Center, Right, Fill }

    public enum BetterListViewImageAlignmentVertical { Default, Above, Top, Middle, Bottom }
}
