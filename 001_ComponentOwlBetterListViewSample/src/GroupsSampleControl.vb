' Builds a grouped list view for the samples host. It loads two embedded PNG icons, then creates
' three groups and seven items inside one BeginUpdate/EndUpdate batch. Six of the items are
' assigned to the first two groups. The list view and a GroupsOptionsControl bound to it are then
' handed to the base class through SetControls.
Imports System.ComponentModel
Imports System.Reflection
Imports ComponentOwl.BetterListView
Imports ComponentOwl.Samples

<ToolboxItem(False)> _
<SampleControlAttribute("Groups", "Main features", "How to display items in collapsible groups.", SampleOptions.RestoreStateOnSelectionChange)> _
Friend NotInheritable Class GroupsSampleControl
	Inherits SampleControl
	Private Const PathIconGroup As String = "ComponentOwl.BetterListView.Samples.VB.groupssample-icon-group.png"
	Private Const PathIconItem As String = "ComponentOwl.BetterListView.Samples.VB.groupssample-icon-item.png"

	Public Sub New()
		' Both resource names must match the embedded resource names exactly, or
		' GetManifestResourceStream finds no stream and the image cannot be loaded.
		Dim executingAssembly = Reflection.Assembly.GetExecutingAssembly()
		Dim imageGroup = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconGroup))
		Dim imageItem = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconItem))

		Dim listView As BetterListView = New BetterListView()
		listView.BeginUpdate()
		Dim group1 = New BetterListViewGroup("Pictures in Stock") With { _
			.Image = imageGroup _
		}
		' Only this group overrides font and fore color, so it renders differently from the other
		' two groups.
		Dim group2 = New BetterListViewGroup("Sold Out Items") With { _
			.Image = imageGroup, _
			.Font = New Font(FontFamily.GenericSerif, 11, FontStyle.Italic), _
			.ForeColor = Color.DarkGray _
		}
		Dim group3 = New BetterListViewGroup("Other Items") With { _
			.Image = imageGroup _
		}
		listView.Groups.AddRange(New BetterListViewGroup() {group1, group2, group3})
		listView.Items.AddRange(New BetterListViewItem() {New BetterListViewItem(imageItem, "Blue Mountain"), New BetterListViewItem(imageItem, "Sleeping in the Clouds"), New BetterListViewItem(imageItem, "Total Awakening"), New BetterListViewItem(imageItem, "Painter's Impression"), New BetterListViewItem(imageItem, "Story of Chucky"), New BetterListViewItem(imageItem, "Supernovae"), New BetterListViewItem(imageItem, "Item without group lingers in the 'Default' group")})

		' Groups(0) is group1 because AddRange keeps order. Items 0–2 go there and items 3–5 go to
		' group2, while item 6 is put in no group.
		listView.Groups(0).Items.AddRange(New BetterListViewItem() {listView.Items(0), listView.Items(1), listView.Items(2)})
		listView.Groups(1).Items.AddRange(New BetterListViewItem() {listView.Items(3), listView.Items(4), listView.Items(5)})

		listView.AutoSizeItemsInDetailsView = True
		listView.FontItems = WinFormsUtils.CreateFont()
		listView.EndUpdate()

		SetControls(listView, Nothing, New GroupsOptionsControl(listView))
	End Sub
End Class
