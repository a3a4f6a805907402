' Keeps a BetterListView and a DataGridView working on the same data source, and writes list-view
' actions back into that source. Each action handler first raises GetDataSourceType so the host
' can report the bound source: a string array, a person list, a DataTable, a DataView or another
' IList. Each branch then handles that source in its own way. Sorting, adding and removing all
' change the source itself and then refresh the CurrencyManager taken from the list view's
' BindingContext, so that both bound controls reread the data.
Imports System.ComponentModel
Imports System.Text


Partial Friend NotInheritable Class DataBindContentControl
    Inherits UserControl

    Public ReadOnly Property ControlListView() As BetterListView
        Get
            Return Me.listView
        End Get
    End Property

    Public ReadOnly Property ControlDataGridView() As DataGridView
        Get
            Return Me.dataGridView
        End Get
    End Property

    ''' <summary>
    ''' Handlers read dstype right after raising this event, so the subscriber is expected to fill
    ''' it in through the event argument.
    ''' </summary>
    Public Event GetDataSourceType As GetDataSourceTypeDelegate

    Public Sub New()
        InitializeComponent()
        ' In the designer, setup and handler wiring are skipped and only the bare child controls
        ' are shown.
        If LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
            Return
        End If

        Me.listView.FullRowSelect = True
        Me.listView.HideSelection = False
        Me.listView.LabelEditActivation = BetterListViewLabelEditActivation.SlowDoubleClick
        Me.listView.LabelEdit = True
        Me.listView.SortVirtual = True
        Me.listView.View = BetterListViewView.Details

        ' The sort handler carries the list view's sort order over into the bound data source.
        AddHandler Me.listView.AfterItemSort, AddressOf Me.BetterListViewOnAfterItemSort
        AddHandler Me.listView.AfterLabelEdit, AddressOf Me.BetterListViewOnAfterLabelEdit
        AddHandler Me.listView.AfterLabelEditCancel, AddressOf Me.BetterListViewOnAfterLabelEditCancel
        AddHandler Me.listView.ColumnReordered, AddressOf Me.BetterListViewOnColumnReordered
        AddHandler Me.listView.SelectedItemsChanged, AddressOf Me.BetterListViewOnSelectedItemsChanged
    End Sub

    ''' <summary>
    ''' The list-view items act as sort keys and the source entries are sorted alongside them with
    ''' the list view's own comparer. For example, items B, A, C over {"b","a","c"} become A, B, C,
    ''' so the source becomes {"a","b","c"}.
    ''' </summary>
    Private Sub BetterListViewOnAfterItemSort(ByVal sender As Object, ByVal eventArgs As BetterListViewAfterItemSortEventArgs)
        Dim dstype As DataSourceType = Nothing
        RaiseEvent GetDataSourceType(dstype)

        If (dstype = DataSourceType.ArrayString) Then
            Dim sourceArray As String() = CType(Me.listView.DataSource, String())

            Dim items As String() = New String(sourceArray.Length - 1) {}
            sourceArray.CopyTo(items, 0)

            Dim listViewItems As BetterListViewItem() = New BetterListViewItem(items.Length - 1) {}
            Me.listView.Items.CopyTo(listViewItems, 0)

            Dim comparer As BetterListViewItemComparer = Me.listView.ItemComparer
            ' The comparer must take the current sort list before Array.Sort uses it, or the keys
            ' would be ordered by stale criteria.
            comparer.SetSortList(Me.listView.SortList, Me.listView.Columns, True)
            Array.Sort(listViewItems, items, comparer)

            items.CopyTo(sourceArray, 0)

        ElseIf (dstype = DataSourceType.DataTable) OrElse (dstype = DataSourceType.DataView) Then
            Dim view As DataView

            If (dstype = DataSourceType.DataView) Then
                view = CType(Me.listView.DataSource, DataView)
            Else
                view = CType(Me.listView.DataSource, DataTable).DefaultView
            End If

            Dim sb As StringBuilder = New StringBuilder()
            ' Builds a DataView sort expression from the sort list, using ValueMember and falling
            ' back to DisplayMember. For example, Name ascending then Age descending gives "Name
            ' ASC, Age DESC".
            For Each sortInfo As BetterListViewSortInfo In Me.listView.SortList
                Dim columnHeader As BetterListViewColumnHeader = Me.listView.Columns(sortInfo.ColumnIndex)
                sb.AppendFormat("{0}{1} {2}", If(sb.Length = 0, String.Empty, ", "), If(String.IsNullOrEmpty(columnHeader.ValueMember), columnHeader.DisplayMember, columnHeader.ValueMember), If(sortInfo.OrderAscending, "ASC", "DESC"))
            Next

            view.Sort = sb.ToString()
        Else
            ' Any other source is treated as an IList. A sorted copy is made, then the list is
            ' cleared and refilled, so the bound instance itself ends up in the new order.
            Dim list As IList = CType(Me.listView.DataSource, IList)

            Dim listViewItems As BetterListViewItem() = New BetterListViewItem(list.Count - 1) {}
            Dim items As Object() = New Object(list.Count - 1) {}

            Me.listView.Items.CopyTo(listViewItems, 0)
            list.CopyTo(items, 0)

            Dim comparer As BetterListViewItemComparer = Me.listView.ItemComparer
            comparer.SetSortList(Me.listView.SortList, Me.listView.Columns, True)
            Array.Sort(listViewItems, items, comparer)

            list.Clear()
            For Each item As Object In items
                list.Add(item)
            Next
        End If

        ' Tells both bound controls to reread the reordered source.
        CType(Me.listView.BindingContext(Me.listView.DataSource), CurrencyManager).Refresh()
    End Sub

    Private Sub BetterListViewOnAfterLabelEdit(ByVal sender As Object, ByVal eventArgs As BetterListViewLabelEditEventArgs)
        Dim index As Integer = eventArgs.SubItem.Item.Index

        ' The loop stops at the smaller of the sub-item count and the grid's column count, so that
        ' no grid column out of range is addressed. The row index is taken straight from the
        ' list-view item index.
        For i As Integer = 0 To Math.Min(eventArgs.SubItem.Item.SubItems.Count, Me.dataGridView.ColumnCount) - 1
            Me.dataGridView.UpdateCellValue(i, index)
        Next
    End Sub

    Private Sub BetterListViewOnAfterLabelEditCancel(ByVal sender As Object, ByVal eventArgs As BetterListViewLabelEditCancelEventArgs)
        Dim dstype As DataSourceType = Nothing
        RaiseEvent GetDataSourceType(dstype)

        If Not (dstype = DataSourceType.DataView) Then
            Return
        End If

        ' Only DataView sources are checked here. The column is picked by sub-item index, and the
        ' edited text is test-converted to that column's type; the converted value is thrown away.
        Dim convertTo As Type = CType(Me.listView.DataSource, DataView).Table.Columns(eventArgs.SubItem.Index).DataType
        Dim converter As TypeConverter = TypeDescriptor.GetConverter(convertTo)
        Try
            converter.ConvertFromString(eventArgs.Label)
        Catch e As Exception
            MessageBox.Show("Provided value is not valid.", "Label Edit", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' A failed conversion cancels the edit, so text that does not fit the column never
            ' reaches the source.
            eventArgs.CancelEdit = True
        End Try
    End Sub

    Private Sub BetterListViewOnColumnReordered(ByVal sender As Object, ByVal eventArgs As BetterListViewColumnReorderedEventArgs)
        ' Only warns when columns are bound. The reorder itself is not undone here.
        If Not Me.listView.DataBindColumns Then
            Return
        End If

        MessageBox.Show("Cannot reorder bound columns." & Environment.NewLine & "Set 'Column binding mehtod' to 'Custom' for sorting.", "Column Reorder", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub BetterListViewOnSelectedItemsChanged(ByVal sender As Object, ByVal eventArgs As BetterListViewSelectedItemsChangedEventArgs)
        ' Remove is enabled only while at least one item is selected.
        Me.buttonRemoveListView.Enabled = eventArgs.SelectedItemsNew.Count <> 0
    End Sub

    Private Sub DataGridViewOnCellEndEdit(ByVal sender As Object, ByVal eventArgs As DataGridViewCellEventArgs)
        ' After a grid edit, the list view is refreshed from the shared source.
        CType(Me.listView.BindingContext(Me.listView.DataSource), CurrencyManager).Refresh()
    End Sub

    Private Sub ButtonAddListViewOnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim dstype As DataSourceType = Nothing
        RaiseEvent GetDataSourceType(dstype)

        ' A string array has a fixed length, so no item can be added.
        If (dstype = DataSourceType.ArrayString) Then
            MessageBox.Show("Cannot add new items in a fixed-size array.", "Add Row", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return

        ElseIf (dstype = DataSourceType.ListPerson) Then
            Dim persons As List(Of Person) = CType(Me.listView.DataSource, List(Of Person))
            persons.Add(New Person())

        ElseIf (dstype = DataSourceType.DataTable) OrElse (dstype = DataSourceType.DataView) Then
            Dim table As DataTable

            If (dstype = DataSourceType.DataTable) Then
                table = CType(Me.listView.DataSource, DataTable)
            Else
                table = CType(Me.listView.DataSource, DataView).Table
            End If

            table.Rows.Add(table.NewRow())

        Else
            ' Any source type not handled above throws, so an unsupported source never fails
            ' silently.
            Throw New ApplicationException(String.Format("Unknown data source: '{0}'.", dstype))
        End If

        Dim manager As CurrencyManager = CType(Me.listView.BindingContext(Me.listView.DataSource), CurrencyManager)
        manager.Refresh()
        ' Moves the current position to the new last entry. For example, adding to 4 rows gives
        ' Count 5 and Position 4; the focus and BeginEdit calls then start a label edit.
        manager.Position = manager.Count - 1

        Me.listView.Focus()
        Me.listView.BeginEdit()
    End Sub

    Private Sub ButtonRemoveListViewOnClick(ByVal sender As Object, ByVal eventArgs As EventArgs)
        Dim dstype As DataSourceType = Nothing
        RaiseEvent GetDataSourceType(dstype)

        If (dstype = DataSourceType.ArrayString) Then
            MessageBox.Show("Cannot remove items from a fixed-size array.", "Remove Row", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Dim manager As CurrencyManager = CType(Me.listView.BindingContext(Me.listView.DataSource), CurrencyManager)
        Dim selectedIndices As BetterListViewSelectedIndexCollection = Me.listView.SelectedIndices
        Dim focusedIndex As Integer
        ' Records the index to restore after removal: the binding position when DataBindPosition
        ' is set, otherwise the first selected index, or 0 when nothing is selected.
        If Me.listView.DataBindPosition Then
            focusedIndex = manager.Position
        Else
            focusedIndex = If(selectedIndices.Count <> 0, selectedIndices(0), 0)
        End If


        ' Binding and list-view drawing are suspended so that the removals are applied as one
        ' batch and not refreshed row by row.
        manager.SuspendBinding()
        Me.listView.BeginUpdate()
        ' The loop runs from the end of the collection, so with ascending indices an earlier
        ' removal never shifts a later target. For example, with 1 and 3 selected, 3 is removed
        ' first and 1 is still valid.
        For i As Integer = selectedIndices.Count - 1 To 0 Step -1
            manager.RemoveAt(selectedIndices(i))
        Next
        Me.listView.EndUpdate()
        manager.ResumeBinding()
        manager.Refresh()

        ' Clamps the saved index to the rows that are left. For example, with 5 rows, a saved
        ' index of 4 and 2 rows removed, Count is 3 and the index becomes 2.
        focusedIndex = Math.Min(focusedIndex, manager.Count - 1)
        If Me.listView.DataBindPosition Then
            manager.Position = focusedIndex

        Else

            ' Without position binding, the single item at the clamped index is selected instead.
            Me.listView.SelectedIndices.Set(New Integer() {focusedIndex})
        End If
    End Sub
End Class
