' Builds a list view of five numbered items in one group. Clicking an item activates it, and the
' handler marks it hidden through its Tag. InvisibleItemListView then skips drawing that item
' until the options control's button clears the tags.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports ComponentOwl.BetterListView
Imports ComponentOwl.Samples

<ToolboxItem(False)> _
<SampleControlAttribute("Invisible Items", "Main features", "How to hide individual items.", SampleOptions.RestoreStateOnSelectionChange)> _
Friend NotInheritable Class InvisibleItemsSampleControl
	Inherits SampleControl
	Private Const PathIconHappy As String = "ComponentOwl.BetterListView.Samples.VB.icon-happy.png"
	Private Const PathIconSad As String = "ComponentOwl.BetterListView.Samples.VB.icon-sad.png"

	Private ReadOnly imageHappy As Image
	Private ReadOnly imageSad As Image

	Public Sub New()
		MyBase.New(512, 256, False)

		Dim executingAssembly As Assembly = Reflection.Assembly.GetExecutingAssembly()
		Me.imageHappy = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconHappy))
		Me.imageSad = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconSad))

		Dim listView As InvisibleItemListView = New InvisibleItemListView()
		listView.BeginUpdate()
		Dim group As BetterListViewGroup = New BetterListViewGroup("Click on item to hide it using owner drawing")
		For index As Integer = 0 To 4
			Dim item As BetterListViewItem = New BetterListViewItem(index.ToString(CultureInfo.InvariantCulture))
			' Bit 0 tests parity: indexes 0, 2 and 4 get the happy icon and bold text, while 1 and
			' 3 get the sad icon.
			If (index And 1) = 0 Then
				item.Image = imageHappy
				item.IsBold = True
			Else
				item.Image = imageSad
				item.IsBold = False
			End If
			group.Items.Add(item)
		Next index
		listView.Groups.Add(group)
		' OneClick makes a single click raise ItemActivate, so one click hides an item.
		listView.Activation = ItemActivation.OneClick
		listView.ShowGroups = True
		listView.View = BetterListViewView.List
		listView.EndUpdate()

		AddHandler listView.ItemActivate, AddressOf ListViewItemActivate

		SetControls(listView, Nothing, New InvisibleItemsOptionsControl(listView))
	End Sub

	Private Sub ListViewItemActivate(ByVal sender As Object, ByVal eventArgs As BetterListViewItemActivateEventArgs)
		' Tag False is the value OnDrawItem checks for. Invalidating and refreshing repaint at
		' once, so the item disappears without waiting for another redraw.
		eventArgs.Item.Tag = False
		eventArgs.Item.Invalidate()
		eventArgs.Item.ListView.Refresh()
	End Sub
End Class
