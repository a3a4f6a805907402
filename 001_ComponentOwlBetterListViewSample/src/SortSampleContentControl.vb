' Builds a details-view list of films whose five columns can all be clicked to sort, using
' multi-column sorting with the sort order shown in the headers. The constructor fills the list
' between BeginUpdate and EndUpdate. It then hooks ItemChecked, so checking an item re-sorts the
' list while the CheckBoxItemComparer is still installed. CreateItem gives each subitem a Key
' separate from its display text, so sorts can compare surnames and numbers rather than the
' formatted strings. The unsort click handler returns the list to its unsorted order.
Imports ComponentOwl.BetterListView
Imports ComponentOwl.Samples
Imports System.ComponentModel

<ToolboxItem(False)> _
Friend NotInheritable Class SortSampleContentControl

   ''' <summary>
   ''' Exposes the inner list so SortSampleControl can pass it to SetControls.
   ''' </summary>
   Public ReadOnly Property ListViewComponent() As BetterListView
      Get
         Return listView
      End Get
   End Property

   Public Sub New()
      ' This call is required by the Windows Form Designer.
      InitializeComponent()

      ' Add any initialization after the InitializeComponent() call.
      If LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
         ' At design time the constructor stops here, so the designer shows no sample columns or
         ' items and attaches no ItemChecked handler.
         Return
      End If

      ' Redrawing is deferred until the matching EndUpdate below, so adding columns and fifteen
      ' items doesn't repaint the list each time.
      listView.BeginUpdate()

      listView.Columns.Add("Title", 112)
      listView.Columns.Add("Director", 152)
      listView.Columns.Add("Year", 64)
      listView.Columns.Add("Duration", 80)
      listView.Columns.Add("Rating", 64)

      ' Every column gets the Multiple sort method and a clickable header that shows the sort
      ' order.
      For Each column As BetterListViewColumnHeader In listView.Columns
         column.SortMethod = BetterListViewSortMethod.Multiple
         column.Style = BetterListViewColumnHeaderStyle.ShowSortOrder Or BetterListViewColumnHeaderStyle.Clickable
      Next

      listView.Items.Add(CreateItem("Shining, The", "Stanley", "Kubrick", 1980, 119, 90))
      listView.Items.Add(CreateItem("Magnolia", "Paul Thomas", "Anderson", 1999, 188, 89))
      listView.Items.Add(CreateItem("Munich", "Steven", "Spielberg", 2005, 164, 80))
      listView.Items.Add(CreateItem("21 Grams", "Alejandro González", "Iñárritu", 2003, 125, 82))
      listView.Items.Add(CreateItem("American Psycho", "Mary", "Harron", 2000, 98, 65))
      listView.Items.Add(CreateItem("Terminal, The", "Steven", "Spielberg", 2004, 128, 76))
      listView.Items.Add(CreateItem("Barfly", "Barbet", "Schroeder", 1987, 100, 84))
      listView.Items.Add(CreateItem("2001: A Space Odyssey", "Stanley", "Kubrick", 1968, 141, 82))
      listView.Items.Add(CreateItem("Sideways", "Alexander", "Payne", 2004, 126, 76))
      listView.Items.Add(CreateItem("Gandhi", "Richard", "Attenborough", 1982, 188, 86))
      listView.Items.Add(CreateItem("Jurassic Park", "Steven", "Spielberg", 1993, 127, 84))
      listView.Items.Add(CreateItem("Stalker", "Andrej", "Tarkovskij", 1979, 163, 87))
      listView.Items.Add(CreateItem("40 Days and 40 Nights", "Michael", "Lehmann", 2002, 90, 53))
      listView.Items.Add(CreateItem("88 Minutes", "Jon", "Avnet", 2007, 108, 60))
      listView.Items.Add(CreateItem("2012", "Roland", "Emmerich", 2009, 151, 61))

      listView.CheckBoxes = BetterListViewCheckBoxes.TwoState
      listView.FullRowSelect = True
      ' The ItemChecked handler looks for this comparer type before it re-sorts.
      listView.ItemComparer = New CheckBoxItemComparer
      listView.SortedColumnsRowsHighlight = BetterListViewSortedColumnsRowsHighlight.SortedColumns
      listView.View = BetterListViewView.Details

      listView.EndUpdate()

      ' The handler is attached only after setup, and no items are checked during setup.
      AddHandler listView.ItemChecked, AddressOf BetterListViewOnItemChecked
   End Sub

   ''' <summary>
   ''' Each subitem keeps readable text and a separate Key, so the Key can be compared instead of
   ''' the text. For example, a 119-minute film shows "119 min" with Key 119. "Stanley Kubrick" is
   ''' keyed by "Kubrick", so sorting by director uses the surname.
   ''' </summary>
   Private Shared Function CreateItem(ByVal title As String, ByVal directorName As String, ByVal directorSurname As String, ByVal year As UInt16, ByVal duration As UInt16, ByVal rating As Byte) As BetterListViewItem
      Dim directorSubItem As New BetterListViewSubItem(String.Format("{0} {1}", directorName, directorSurname))
      directorSubItem.Key = directorSurname

      Dim yearSubItem As New BetterListViewSubItem(year.ToString)
      yearSubItem.Key = year
      Dim durationSubItem As New BetterListViewSubItem(String.Format("{0} min", duration))
      durationSubItem.Key = duration
      Dim ratingSubItem As New BetterListViewSubItem(String.Format("{0} %", rating))
      ratingSubItem.Key = rating

      Dim item As New BetterListViewItem(title)
      item.SubItems.AddRange(New BetterListViewSubItem() {directorSubItem, yearSubItem, durationSubItem, ratingSubItem})

      Return item
   End Function

   Private Sub BetterListViewOnItemChecked(ByVal obj As Object, ByVal eventArgs As BetterListViewItemCheckedEventArgs)
      ' If some other comparer has replaced CheckBoxItemComparer, checking an item leaves the
      ' current order alone.
      If Not (TypeOf listView.ItemComparer Is CheckBoxItemComparer) Then
         Return
      End If

      ' Re-applies the current sort, so a change in check state can move the item.
      listView.Sort()
   End Sub

   Private Sub ButtonUnsortOnClick(ByVal sender As Object, ByVal eventArgs As EventArgs)
      listView.Unsort()
   End Sub
End Class
