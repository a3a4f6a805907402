''' <summary>
''' List view that makes LinkItem rows behave like hyperlinks. On each mouse move it finds the
''' LinkItem whose first-cell text lies under the pointer, underlines that item and shows the hand
''' cursor, and restores the previous item. The linkItemCurrent field ties the mouse handlers
''' together: while it is set, mouse-down skips the base handling, and mouse-up turns the link
''' violet and raises LinkClicked.
''' </summary>
Friend NotInheritable Class LinkListView
	Inherits BetterListView

	Public Event LinkClicked As EventHandler

	Public Sub New()
	End Sub

#Region "Overriden methods"

	Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
		MyBase.OnMouseMove(e)

		Dim hoveredItem As LinkItem = GetLinkItem(e.Location)

		Me.BeginUpdate()

		If Not Object.ReferenceEquals(linkItemCurrent, hoveredItem) Then
			If linkItemCurrent IsNot Nothing Then
				linkItemCurrent.Font = Control.DefaultFont
				Me.Cursor = Cursors.[Default]
			End If

			If hoveredItem IsNot Nothing Then
				hoveredItem.Font = fontLink
				Me.Cursor = Cursors.Hand
			End If

			linkItemCurrent = hoveredItem

		ElseIf hoveredItem Is Nothing Then
			Me.Cursor = Cursors.[Default]
		End If

		EndUpdate()
	End Sub

	Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
		If linkItemCurrent IsNot Nothing Then
			Return
		End If

		MyBase.OnMouseDown(e)
	End Sub

	Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
		If linkItemCurrent IsNot Nothing Then
			linkItemCurrent.ForeColor = Color.BlueViolet
			RaiseEvent LinkClicked(Me, EventArgs.Empty)
		End If

		MyBase.OnMouseUp(e)
	End Sub

#End Region


#Region "Private interface"

	Private Function GetLinkItem(ptMouse As Point) As LinkItem
		Dim item As BetterListViewItem = GetItemAt(ptMouse)
		If item Is Nothing Then
			Return Nothing
		End If

		Dim link As LinkItem = TryCast(item, LinkItem)
		If link IsNot Nothing Then
			' Only the text bounds of the first cell count as a hit, so pointing at the row's
			' image or at blank space in the row gives Nothing.
			If link.Bounds.SubItemBounds(0).BoundsText.Contains(ptMouse) Then
				Return link
			End If
		End If

		Return Nothing
	End Function

#End Region

#Region "Links support"

	Private ReadOnly fontLink As New Font(Control.DefaultFont, FontStyle.Underline)
	'Specifies that currently hovered over Link item.
	Private linkItemCurrent As LinkItem

#End Region
End Class
