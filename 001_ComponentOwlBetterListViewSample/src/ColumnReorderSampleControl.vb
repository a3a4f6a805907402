' Builds a five-column detail view of music tracks and pairs it with a ColumnReorderOptionsControl
' that controls reordering and header behaviour. Columns and items are added inside one
' BeginUpdate/EndUpdate pair, and then each sub-item gets its sort key and alignment. The list is
' then handed to SetControls, and the options control's constructor at once reapplies its defaults
' to every header.
Imports System.ComponentModel
Imports ComponentOwl.Samples

''' <summary>
''' This control demonstrates column reordering.
''' </summary>
<SampleControl("Column Reordering", "Main features", "Automatic and custom column header reordering.")> _
<ToolboxItem(False)> _
Friend NotInheritable Class ColumnReorderSampleControl
	Inherits SampleControl
	#Region "Construction"
	''' <summary>
	''' Creates a new <see cref="ColumnReorderSampleControl"/> instance.
	''' </summary>
	Public Sub New()
		MyBase.New(640, 256, False)

		Dim listView As New BetterListView()

		' Populate with sample items and sub-items
		listView.BeginUpdate()
		listView.Columns.AddRange( _
			New BetterListViewColumnHeader() _
			{ _
			 New BetterListViewColumnHeader("Artist", 128), _
			 New BetterListViewColumnHeader("Track", 64), _
			 New BetterListViewColumnHeader("Title", 128), _
			 New BetterListViewColumnHeader("Duration", 64), _
			 New BetterListViewColumnHeader("Album Name", 160) _
			} _
		)
		' Makes every header sortable by click; this matches the options control's default, so its
		' first update keeps the same style.
		For Each header As BetterListViewColumnHeader In listView.Columns
			header.Style = BetterListViewColumnHeaderStyle.ClickableSort
		Next header
		listView.Items.AddRange( _
			New BetterListViewItem() _
			{ _
			 New BetterListViewItem(New String() {"Dido", "11", "See The Sun", "10:37", "Life for Rent"}), _
			 New BetterListViewItem(New String() {"Amethystium", "04", "Autumn Interlude", "5:54", "Emblem (Selected Pieces)"}), _
			 New BetterListViewItem(New String() {"Boney M", "03", "Rasputin", "5:55", "The Best Of"}), _
			 New BetterListViewItem(New String() {"Dashboard Confessional", "09", "Carve Your Heart", "3:42", "A Mark, A Mission, A Brand, A Scar"}), _
			 New BetterListViewItem(New String() {"Deep Forest", "05", "Deep Folk Song", "2:27", "Made in Japan"}), _
			 New BetterListViewItem(New String() {"Delerium", "06", "Tectonic Shift", "7:12", "Nuages Du Monde"}) _
			} _
		)
		' Track numbers get integer keys so that ordering by key is numeric: "04" becomes 4 and
		' "11" becomes 11.
		listView.Items(0).SubItems(1).Key = 11
		listView.Items(1).SubItems(1).Key = 4
		listView.Items(2).SubItems(1).Key = 3
		listView.Items(3).SubItems(1).Key = 9
		listView.Items(4).SubItems(1).Key = 5
		listView.Items(5).SubItems(1).Key = 6
		' Durations are keyed in total seconds. For example, 10:37 is 10*60+37 = 637, so it sorts
		' after 7:12 (432), while as text "10:37" would come before "5:54".
		listView.Items(0).SubItems(3).Key = 637 ' 10:37
		listView.Items(1).SubItems(3).Key = 354 '  5:54
		listView.Items(2).SubItems(3).Key = 355 '  5:55
		listView.Items(3).SubItems(3).Key = 222 '  3:42
		listView.Items(4).SubItems(3).Key = 147 '  2:27
		listView.Items(5).SubItems(3).Key = 432 '  7:12
		' Index 1 is the Track column and index 3 is the Duration column; every item was created
		' with five values, so both indexes exist.
		For Each item As BetterListViewItem In listView.Items
			item.SubItems(1).AlignHorizontal = TextAlignmentHorizontal.Center
			item.SubItems(3).AlignHorizontal = TextAlignmentHorizontal.Right
		Next item
		listView.Font = WinFormsUtils.CreateFont(10.0F)
		listView.FullRowSelect = True
		listView.View = BetterListViewView.Details
		listView.EndUpdate()

		' Set user interface
		Me.SetControls(listView, Nothing, New ColumnReorderOptionsControl(listView))
	End Sub
	#End Region
End Class
