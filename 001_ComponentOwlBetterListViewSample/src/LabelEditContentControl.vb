' Builds a three-column details list of sample players whose names and cells can be edited in
' place, with every column header sortable. CreateItem turns each record into a row: the Birthdate
' cell shows short-date text and keeps the DateTime itself as its Key, and the Position cell gets
' its text from PlayerPositionToString. Two label-edit handlers work as a pair on the Birthdate
' column. The cancel handler rejects text that does not parse as a date, and the after-edit
' handler parses accepted text back into the sub-item's Key.
Imports System.ComponentModel
Imports ComponentOwl.Samples

Partial Friend NotInheritable Class LabelEditContentControl

	Public ReadOnly Property ListViewControl() As BetterListView
		Get
			Return listView
		End Get
	End Property

	Public Sub New()
		' required by Visual Studio Designer
		InitializeComponent()

		' When the control is hosted by the designer, the constructor returns here, so no columns,
		' rows or edit handlers are added at design time.
		If LicenseManager.UsageMode = LicenseUsageMode.Designtime Then
			Return
		End If

		listView.BeginUpdate()
		Me.listView.Columns.AddRange(New BetterListViewColumnHeader() {New BetterListViewColumnHeader("Name", 128), New BetterListViewColumnHeader("Birthdate", 160), New BetterListViewColumnHeader("Position", 128)})
		For Each column As BetterListViewColumnHeader In Me.listView.Columns
			column.Style = BetterListViewColumnHeaderStyle.Sortable
		Next column

		' Column index 1 is Birthdate, whose sub-items carry DateTime keys set by CreateItem and
		' by ListViewAfterLabelEdit.
		Me.listView.Columns(1).SortMethod = BetterListViewSortMethod.NumericThenLexicographic

		Me.listView.Items.AddRange(New BetterListViewItem() {CreateItem("Ondřej Pavelec", 1978, 8, 31, PlayerPosition.Goaltender), CreateItem("Jan Hejda", 1978, 6, 18, PlayerPosition.Defenceman), CreateItem("Petr Čajánek", 1975, 8, 18, PlayerPosition.RightWing), _
			CreateItem("Roman Červenka", 1985, 12, 10, PlayerPosition.Centre), CreateItem("Patrik Eliáš", 1976, 4, 13, PlayerPosition.LeftWing), CreateItem("Tomáš Rolinek", 1980, 2, 17, PlayerPosition.Forward)})
		Me.listView.Font = WinFormsUtils.CreateFont()
		Me.listView.FullRowSelect = True
		Me.listView.LabelEdit = True
		Me.listView.Parent = Me
		Me.listView.View = BetterListViewView.Details
		listView.EndUpdate()

		AddHandler Me.listView.AfterLabelEditCancel, New BetterListViewLabelEditCancelEventHandler(AddressOf ListViewAfterLabelEditCancel)
		AddHandler Me.listView.AfterLabelEdit, New BetterListViewLabelEditEventHandler(AddressOf ListViewAfterLabelEdit)
	End Sub

	''' <summary>
	''' Only the six named positions map to text; any other PlayerPosition value throws, so adding
	''' an enum member without a matching case makes CreateItem fail for it.
	''' </summary>
	Private Shared Function PlayerPositionToString(position As PlayerPosition) As String
		Select Case position
			Case PlayerPosition.Centre
				Return "Centre"

			Case PlayerPosition.Defenceman
				Return "Defenceman"

			Case PlayerPosition.Forward
				Return "Forward"

			Case PlayerPosition.Goaltender
				Return "Goaltender"

			Case PlayerPosition.LeftWing
				Return "Left wing"

			Case PlayerPosition.RightWing
				Return "Right wing"

			Case Else
				Throw New ApplicationException(String.Format("Unknown player position: '{0}'.", position))

		End Select
	End Function

	''' <summary>
	''' A Birthdate (column 1) that is not a date is not stored: the old text and key stay.
	''' </summary>
	Private Sub ListViewAfterLabelEditCancel(sender As Object, eventArgs As BetterListViewLabelEditCancelEventArgs)
		Dim birthdate As DateTime
		' Examples: typing "abc" into a Birthdate cell makes TryParse fail, so CancelEdit becomes
		' True; any text in column 0 or 2 leaves CancelEdit False because the index test fails
		' first.
		eventArgs.CancelEdit = eventArgs.SubItem.Index = 1 AndAlso Not DateTime.TryParse(eventArgs.Label, birthdate)
	End Sub

	Private Sub ListViewAfterLabelEdit(sender As Object, eventArgs As BetterListViewLabelEditEventArgs)
		Dim subItem As BetterListViewSubItem = eventArgs.SubItem
		' Only the Birthdate sub-item is re-keyed, keeping its Key a DateTime as CreateItem first
		' set it; name and position edits change the text alone.
		If subItem.Index = 1 Then
			subItem.Key = DateTime.Parse(eventArgs.Label)
		End If
	End Sub

	Private Function CreateItem(name As String, year As Integer, month As Integer, day As Integer, position As PlayerPosition) As BetterListViewItem
		Dim item As New BetterListViewItem(name)
		' The DateTime constructor throws on an impossible day or month, such as month 13, so each
		' sample record must hold a real calendar date.
		Dim dateBirth As New DateTime(year, month, day)
		' Sub-items follow the item's own text in column order: index 1 is Birthdate and index 2
		' is Position, which the edit handlers rely on.
		item.SubItems.AddRange(New BetterListViewSubItem() {
			New BetterListViewSubItem(dateBirth.ToShortDateString()) With {
				.AlignHorizontal = TextAlignmentHorizontal.Right,
				.Key = dateBirth
			},
			New BetterListViewSubItem(PlayerPositionToString(position)) With {
				.AlignHorizontal = TextAlignmentHorizontal.Right
			}
		})

		Return item
	End Function

End Class
