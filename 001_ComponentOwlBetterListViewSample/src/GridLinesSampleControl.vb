Imports ComponentOwl.BetterListView


''' <include file='GridLinesSampleControlDoc.xml' path='docs/member[@name="T:GridLinesSampleControl"]/*'/>
<System.ComponentModel.ToolboxItem(False)> _
<ComponentOwl.Samples.SampleControlAttribute("Grid Lines", _
                                          "Other features", _
                                           "Showing horizontal and vertical dividing lines between items in Details view.")> _
Friend NotInheritable Class GridLinesSampleControl
	Inherits ComponentOwl.Samples.SampleControl

	''' <include file='GridLinesSampleControlDoc.xml' path='docs/member[@name="M:GridLinesSampleControl.#ctor"]/*'/>
	Public Sub New()

		MyBase.New(512, 256, False)

		' Create a BetterListView control.
		Dim mainControl As New BetterListView

		' Pairs with EndUpdate below. Keep every column, item and property change between the
		' two calls.
		mainControl.BeginUpdate()

		' Add three column headers to the control. They'll be automatically
		' shown since you can show column headers only in Details or Tile views,
		' which are the only views that support columns.
		mainControl.Columns.AddRange( _
			New BetterListViewColumnHeader() {New BetterListViewColumnHeader("First Name", 128), New BetterListViewColumnHeader("Last Name", 128), _
			New BetterListViewColumnHeader("Year of Birth", 128)})

		' Add four items to the control. Each of them will display three subitems
		' in Details view, represented by other strings in the array.
		mainControl.Items.AddRange( _
			New BetterListViewItem() {New BetterListViewItem(New String() {"Phil", "Norton", "1956"}), _
			New BetterListViewItem(New String() {"Joshua", "Wright", "1980"}), _
			New BetterListViewItem(New String() {"Alex", "Skywalker", "1942"}), _
			New BetterListViewItem(New String() {"Stanley", "Sawyer", "1967"})})

		mainControl.Font = ComponentOwl.Samples.WinFormsUtils.CreateFont()

		mainControl.FullRowSelect = True
		' Details view is what makes the columns and subitems added above appear as a grid.
		mainControl.View = BetterListViewView.Details
		mainControl.EndUpdate()

		' The options panel gets this same list instance, so the settings it changes act on
		' the grid shown here rather than on a separate control.
		SetControls(mainControl, Nothing, New GridLinesOptionsControl(mainControl))
	End Sub
End Class
