' Sets up a details-view list with one group holding two items, paired with an
' InsertionMarkOptionsControl that places its mark relative to Groups(0) or Items(0).
Imports System.ComponentModel
Imports ComponentOwl.BetterListView
Imports ComponentOwl.Samples

<ToolboxItem(False)> _
<SampleControlAttribute("Insertion Mark", "Other features", "Displaying insertion mark between items or within item hierarchy (if available).")> _
Friend NotInheritable Class InsertionMarkSampleControl
	Inherits SampleControl
	Public Sub New()
		MyBase.New(512, 256, False)

		Dim listView As BetterListView = New BetterListView()
		listView.BeginUpdate()
		listView.Groups.Add("Group")
		listView.Items.Add("First item")
		listView.Items.Add("Second item")
		' Items are added to the list first and then assigned to the group, so both items end up
		' in Groups(0).
		listView.Groups(0).Items.AddRange(listView.Items)
		listView.AutoSizeItemsInDetailsView = True
		listView.Font = WinFormsUtils.CreateFont()
		listView.FullRowSelect = True
		listView.ShowGroups = True
		listView.View = BetterListViewView.Details
		listView.EndUpdate()

		SetControls(listView, Nothing, New InsertionMarkOptionsControl(listView))
	End Sub
End Class
