' Provides a button that makes every hidden item visible again in the InvisibleItemListView it was
' constructed with.
Imports System.ComponentModel
Imports ComponentOwl.BetterListView

<ToolboxItem(False)> _
Partial Friend NotInheritable Class InvisibleItemsOptionsControl
	Inherits UserControl
	Private ReadOnly listView As InvisibleItemListView

	Public Sub New()
		InitializeComponent()
	End Sub

	Public Sub New(ByVal listView As InvisibleItemListView)
		Me.New()
		Me.listView = listView
	End Sub

	Private Sub ButtonReshowClick(ByVal sender As Object, ByVal e As EventArgs) Handles buttonReshow.Click
		listView.BeginUpdate()

		For Each item As BetterListViewItem In listView.Items
			' A Tag of Nothing fails the Boolean test in OnDrawItem, so the item draws normally
			' again.
			item.Tag = Nothing
		Next item

		listView.EndUpdate()
	End Sub
End Class
