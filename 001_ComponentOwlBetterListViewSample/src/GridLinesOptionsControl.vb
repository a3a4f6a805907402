Imports System.ComponentModel

''' <summary>
''' Shows and hides the horizontal and vertical grid lines of a list in Details view.
''' </summary>
<ToolboxItem(False)> _
Partial Friend NotInheritable Class GridLinesOptionsControl
	Inherits UserControl

	''' <summary>
	''' Stays Nothing when the parameterless constructor runs, as for the designer; UpdateView then
	''' does nothing.
	''' </summary>
	Private ReadOnly listView As BetterListView

	Public Sub New()
		InitializeComponent()
	End Sub

	Public Sub New(ByVal listView As BetterListView)
		Me.New()
		Me.listView = listView
		' Pushes the check boxes' initial state to the list at once, so the list and the options
		' agree before either box changes.
		UpdateView()
	End Sub

	Private Sub CheckBoxOnCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxHorizontal.CheckedChanged, checkBoxVertical.CheckedChanged
		UpdateView()
	End Sub

	Private Sub UpdateView()
		If listView Is Nothing Then
			Return
		End If

		' Both boxes give Grid, one box gives its own direction, and none leaves None.
		Dim gridLines As BetterListViewGridLines = BetterListViewGridLines.None
		If checkBoxHorizontal.Checked AndAlso checkBoxVertical.Checked Then
			gridLines = BetterListViewGridLines.Grid
		ElseIf checkBoxHorizontal.Checked Then
			gridLines = BetterListViewGridLines.Horizontal
		ElseIf checkBoxVertical.Checked Then
			gridLines = BetterListViewGridLines.Vertical
		End If
		listView.GridLines = gridLines
	End Sub

End Class
