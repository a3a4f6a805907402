' List item that adds a Url string to a BetterListView item; LinkListView treats only items of
' this type as links.
Imports ComponentOwl.BetterListView

Friend NotInheritable Class LinkItem
	Inherits BetterListViewItem

	Public Sub New()
	End Sub

	Public Property Url() As String
		Get
			Return m_Url
		End Get
		Set(value As String)
			m_Url = value
		End Set
	End Property
	Private m_Url As String
End Class
