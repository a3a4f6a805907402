' Hides items by owner drawing: an item whose Tag is the Boolean False gets no text, image or
' selection drawn, while a Tag of Nothing or True draws normally.
Imports System.ComponentModel
Imports ComponentOwl.BetterListView

<ToolboxItem(False)> _
Friend NotInheritable Class InvisibleItemListView
	Inherits BetterListView
	Public Sub New()
	End Sub

	Protected Overrides Sub OnDrawItem(ByVal eventArgs As BetterListViewDrawItemEventArgs)
		If TypeOf eventArgs.Item.Tag Is Boolean AndAlso Not CBool(eventArgs.Item.Tag) Then
			eventArgs.DrawText = False
			eventArgs.DrawImage = False
			eventArgs.DrawSelection = False
		End If
		MyBase.OnDrawItem(eventArgs)
	End Sub
End Class
