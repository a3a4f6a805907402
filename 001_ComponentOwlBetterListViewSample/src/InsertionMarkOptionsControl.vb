' Lets the user change the view, placement, color, enabled state and offset of an insertion mark
' on a supplied BetterListView. Each Current* property maps one editor control to a typed value,
' and every change handler funnels into UpdateView. UpdateView builds a new
' BetterListViewInsertionMark from all current values and assigns it in one update batch. The
' constructor fills the view combo and sets defaults while isUpdating silences the handlers, then
' calls UpdateView once.
Imports System.ComponentModel
Imports ComponentOwl.BetterListView
Imports System.Drawing

<ToolboxItem(False)> _
Partial Friend NotInheritable Class InsertionMarkOptionsControl
	Inherits UserControl
	Private Const DefaultView As BetterListViewView = BetterListViewView.Details
	Private Const DefaultInsertionMarkPlacement As InsertionMarkPlacement = InsertionMarkPlacement.AfterFirstItem
	Private Const DefaultCustomColor As Boolean = False
	Private Const DefaultEnabled As Boolean = True
	Private Const DefaultOffset As Integer = 0

	Private ReadOnly listView As BetterListView
	''' <summary>
	''' ReadOnly, so only the constructor can set it; it stays True while defaults are written so
	''' the change events they raise skip UpdateView.
	''' </summary>
	Private ReadOnly isUpdating As Boolean

	Private Property CurrentView As BetterListViewView
		Get
			' Casting SelectedIndex to the enum holds only if the enum values run 0, 1, 2… in the
			' order GetNames returned them when the combo was filled.
			Return CType(comboBoxView.SelectedIndex, BetterListViewView)
		End Get
		Set(ByVal value As BetterListViewView)
			comboBoxView.SelectedIndex = CInt(value)
		End Set
	End Property

	Private Property CurrentInsertionMarkPlacement As InsertionMarkPlacement
		Get
			' The placement combo's item order must match the InsertionMarkPlacement values for
			' this cast to select the right case.
			Return CType(comboBoxInsertionMarkPlacement.SelectedIndex, InsertionMarkPlacement)
		End Get
		Set(ByVal value As InsertionMarkPlacement)
			comboBoxInsertionMarkPlacement.SelectedIndex = CInt(value)
		End Set
	End Property

	Private Property CurrentCustomColor As Boolean
		Get
			Return checkBoxCustomColor.Checked
		End Get
		Set(ByVal value As Boolean)
			checkBoxCustomColor.Checked = value
		End Set
	End Property

	Private Property CurrentEnabled As Boolean
		Get
			Return checkBoxEnabled.Checked
		End Get
		Set(ByVal value As Boolean)
			checkBoxEnabled.Checked = value
		End Set
	End Property

	Private Property CurrentOffset As Integer
		Get
			Return trackBarInsertionMarkOffset.Value
		End Get
		Set(ByVal value As Integer)
			trackBarInsertionMarkOffset.Value = value
		End Set
	End Property

	Public Sub New()
		InitializeComponent()
	End Sub

	Public Sub New(ByVal listView As BetterListView)
		Me.listView = listView
		InitializeComponent()

		isUpdating = True
		comboBoxView.BeginUpdate()
		For Each viewName As String In System.Enum.GetNames(GetType(BetterListViewView))
			comboBoxView.Items.Add(viewName)
		Next viewName
		comboBoxView.EndUpdate()

		CurrentView = DefaultView
		CurrentInsertionMarkPlacement = DefaultInsertionMarkPlacement
		CurrentCustomColor = DefaultCustomColor
		CurrentEnabled = DefaultEnabled
		CurrentOffset = DefaultOffset
		isUpdating = False

		' One explicit call applies the defaults, because the handlers were silenced while they
		' were being set.
		UpdateView()
	End Sub

	Private Sub ComboBoxViewOnSelectedIndexChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles comboBoxView.SelectedIndexChanged
		If isUpdating Then
			Return
		End If

		UpdateView()
	End Sub

	Private Sub ComboBoxPlacementOnSelectedIndexChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles comboBoxInsertionMarkPlacement.SelectedIndexChanged
		If isUpdating Then
			Return
		End If

		UpdateView()
	End Sub

	Private Sub CheckBoxCustomColorOnCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxCustomColor.CheckedChanged
		If isUpdating Then
			Return
		End If

		UpdateView()
	End Sub

	Private Sub CheckBoxEnabledOnCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxEnabled.CheckedChanged
		If isUpdating Then
			Return
		End If

		UpdateView()
	End Sub

	Private Sub TrackBarInsertionMarkOffsetValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles trackBarInsertionMarkOffset.ValueChanged
		If isUpdating Then
			Return
		End If

		UpdateView()
	End Sub

	''' <summary>
	''' Needs at least one group and one item in the list view, since both placements index element
	''' 0.
	''' </summary>
	Private Sub UpdateView()
		listView.BeginUpdate()

		listView.View = CurrentView

		Dim insertionLocation As BetterListViewInsertionLocation
		Select Case CurrentInsertionMarkPlacement
			Case InsertionMarkPlacement.InsideGroup
				insertionLocation = New BetterListViewInsertionLocation(listView.Groups(0).Address, BetterListViewDropPart.Over, 0, CurrentOffset)

			Case InsertionMarkPlacement.AfterFirstItem
				insertionLocation = New BetterListViewInsertionLocation(listView.Items(0).Address, BetterListViewDropPart.After, 0, CurrentOffset)

			' Reached for any placement outside the two handled cases, for example a SelectedIndex
			' of -1 cast to the enum.
			Case Else
				Throw New ApplicationException(String.Format("Unknown insertion mark placement: '{0}'.", CurrentInsertionMarkPlacement))
		End Select

		Dim markColor As Color = Color.Empty
		If CurrentCustomColor Then
			' Alpha 128 of 255 makes the blue mark about half transparent; with the box unchecked,
			' Color.Empty is passed unchanged.
			markColor = Color.FromArgb(128, Color.Blue)
		End If

		listView.InsertionMark = New BetterListViewInsertionMark(insertionLocation, markColor, CurrentEnabled)

		listView.EndUpdate()
	End Sub
End Class
