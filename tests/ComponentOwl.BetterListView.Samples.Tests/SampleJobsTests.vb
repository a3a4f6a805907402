Imports System.Reflection
Imports ComponentOwl.BetterListView.Samples.VB
Imports ComponentOwl.Samples

''' <summary>
''' The samples' own handlers, reached through the browser as a user reaches them: mouse and keys
''' go in through the list's input handlers, and message boxes are answered as they show.
''' </summary>
Public Class SampleJobsTests
	Implements IDisposable

	''' <summary>
	''' xUnit builds a new instance of this class for each test, so every test gets its own browser,
	''' timer and captions.
	''' </summary>
	Private ReadOnly browser As New SampleBrowserForm()
	''' <summary>
	''' A Windows Forms timer ticks on the UI message loop, which a modal box keeps running, so it
	''' can close boxes shown while a test is blocked inside a handler.
	''' </summary>
	Private ReadOnly answerer As New Timer() With {.Interval = 100}
	''' <summary>
	''' Captions of the closed boxes, in the order they closed; tests check how many there are or
	''' the last one.
	''' </summary>
	Private ReadOnly shown As New List(Of String)()

	Public Sub New()
		browser.Show()
		' Closes each message box that a sample shows, keeping its caption.
		AddHandler answerer.Tick, Sub()
			' ToList copies first, because closing a form removes it from OpenForms during the
			' loop; only modal forms close, so the browser stays open.
			For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
				shown.Add(box.Text)
				box.Close()
			Next
		End Sub
		answerer.Start()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		answerer.Dispose()
		browser.Dispose()
	End Sub

	Private Function Open(title As String) As SampleControl
		' Single throws unless exactly one sample has this title; DoEvents then runs the new
		' sample's pending messages before the test reads it.
		browser.ShowSample(SampleBrowserForm.FindSamples(GetType(SampleBrowserForm).Assembly).Single(Function(s) s.Value.Title = title).Key)
		Application.DoEvents()
		Return browser.CurrentSample
	End Function

	Private Shared Sub Raise(control As Control, method As String, args As EventArgs)
		' The On* methods are protected, hence reflection on Control; Invoke dispatches virtually,
		' so the list's own overrides run.
		GetType(Control).GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(control, New Object() {args})
		Application.DoEvents()
	End Sub

	Private Shared Sub Click(control As Control, point As Point)
		Dim args As New MouseEventArgs(MouseButtons.Left, 1, point.X, point.Y, 0)
		Raise(control, "OnMouseDown", args)
		Raise(control, "OnMouseUp", args)
		Raise(control, "OnMouseClick", args)
	End Sub

	Private Shared Sub Drag(control As Control, source As Point, target As Point)
		Raise(control, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, source.X, source.Y, 0))
		' The button stays down over two moves, first halfway in X on the target's row, then onto
		' the target, before the release.
		Raise(control, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, (source.X + target.X) \ 2, target.Y, 0))
		Raise(control, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, target.X, target.Y, 0))
		Raise(control, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, target.X, target.Y, 0))
	End Sub

	Private Shared Sub Press(control As Control, key As Keys)
		Raise(control, "OnKeyDown", New KeyEventArgs(key))
	End Sub

	''' <summary>
	''' A point on the header of the column at this display index.
	''' </summary>
	Private Shared Function Header(listView As BetterListView, index As Integer) As Point
		' Sums the widths of the earlier columns in collection order, then goes 10 pixels in and 6
		' down; widths 200 and 80 at index 2 give (290, 6).
		Return New Point(listView.Columns.Take(index).Sum(Function(c) c.Width) + 10, 6)
	End Function

	Private Shared Function Centre(bounds As Rectangle) As Point
		' Integer division rounds down: bounds at (10, 20) sized 31 by 15 give (25, 27).
		Return New Point(bounds.X + bounds.Width \ 2, bounds.Y + bounds.Height \ 2)
	End Function

	''' <summary>
	''' Edits the sub-item at this column of the selected item with F2, as a user types it.
	''' </summary>
	Private Shared Sub EditSelected(listView As BetterListView, column As Integer, text As String, key As Keys)
		' One Left per column reaches the first column wherever focus started; column 2 of four
		' columns takes four Lefts, then two Rights.
		For i As Integer = 1 To listView.Columns.Count
			Press(listView, Keys.Left)
		Next
		For i As Integer = 1 To column
			Press(listView, Keys.Right)
		Next
		Press(listView, Keys.F2)
		' F2 must have opened exactly one TextBox editor inside the list, or Single throws.
		Dim box As TextBox = listView.Controls.OfType(Of TextBox)().Single()
		box.Text = text
		' Enter commits the text, Escape cancels it.
		Raise(box, "OnKeyDown", New KeyEventArgs(key))
	End Sub

	<Fact>
	Public Sub OverviewKeepsTaskNameFirstAndMovesOtherColumns()
		Dim listView As BetterListView = Open("Overview").ListView
		Dim task As Func(Of String, BetterListViewItem) = Function(text) listView.Items.Single(Function(i) i.Text = text)
		Assert.Same(task("Learn piano").Group, task("Buy a digital piano").Group)

		' No column may move before Task Name; the refusal shows a message box that the timer
		' closes.
		Drag(listView, Header(listView, 1), Header(listView, 0))
		Assert.Equal("Task Name", listView.Columns(0).Text)
		Assert.Equal("Column Reorder", shown.Single())

		Drag(listView, Header(listView, 3), Header(listView, 1))
		Assert.Equal({"Task Name", "% Done", "Priority", "Date Created", "!"}, listView.Columns.Select(Function(c) c.Text))
		Assert.Single(shown)
	End Sub

	<Fact>
	Public Sub OverviewUndoesTheIndeterminateStateAndTogglesTheUrgentCell()
		Dim listView As BetterListView = Open("Overview").ListView
		Dim item As BetterListViewItem = listView.Items(0)
		' The sample puts back the state the item had before Indeterminate: Unchecked at first,
		' Checked once the item is checked.
		item.CheckState = CheckState.Indeterminate
		Assert.Equal(CheckState.Unchecked, item.CheckState)
		item.Checked = True
		item.CheckState = CheckState.Indeterminate
		Assert.Equal(CheckState.Checked, item.CheckState)

		' Clicking the centre of sub-item 4 flips its key between True and False.
		Dim urgent As Point = Centre(item.Bounds.SubItemBounds(4).BoundsOuter)
		Click(listView, urgent)
		Assert.Equal(True, item.SubItems(4).Key)
		Click(listView, urgent)
		Assert.Equal(False, item.SubItems(4).Key)
	End Sub

	<Fact>
	Public Sub SortingPutsCheckedItemsFirstAndUnsortRestoresTheOrder()
		Dim sample As SampleControl = Open("Sorting")
		Dim listView As BetterListView = sample.ListView
		Dim inserted As String() = listView.Items.Select(Function(i) i.Text).ToArray()

		' Clicking the third header sorts by year, compared as integers, ascending.
		Click(listView, Header(listView, 2))
		Dim years As Integer() = listView.Items.Select(Function(i) Integer.Parse(i.SubItems(2).Text)).ToArray()
		Assert.Equal(years.OrderBy(Function(y) y), years)

		Dim last As BetterListViewItem = listView.Items.Last()
		' Checking the last item moves it to the top, as CheckBoxItemComparer orders checked items
		' before unchecked ones.
		Click(listView, Centre(last.Bounds.BoundsCheckBox))
		Assert.True(last.Checked)
		Assert.Same(last, listView.Items(0))

		' Unsort restores the insertion order recorded before sorting.
		Find(sample.ContentControl, "buttonUnsort").PerformClick()
		Assert.Equal(inserted, listView.Items.Select(Function(i) i.Text))
	End Sub

	''' <summary>
	''' A button or radio button of a sample's content or options, late bound for PerformClick.
	''' </summary>
	Private Shared Function Find(parent As Control, name As String) As Object
		' Searches all descendants and requires exactly one match; the Object result lets
		' PerformClick and Checked bind late.
		Return parent.Controls.Find(name, True).Single()
	End Function

	<Fact>
	Public Sub DataBindingAddsToTheSourceAndRefusesWhatTheSourceCannotTake()
		Dim sample As SampleControl = Open("Data Binding")
		Dim listView As BetterListView = sample.ListView
		Dim grid As DataGridView = sample.ContentControl.Controls.OfType(Of DataGridView)().Single()
		Dim count As Integer = listView.Items.Count

		' The add puts a row in the source, seen in both list and grid, and opens an editor that
		' Escape closes.
		Find(sample.ContentControl, "buttonAddListView").PerformClick()
		Application.DoEvents()
		Raise(listView.Controls.OfType(Of TextBox)().Single(), "OnKeyDown", New KeyEventArgs(Keys.Escape))
		Assert.Equal(count + 1, listView.Items.Count)
		Assert.Equal(count + 1, grid.Rows.Count)

		' A plain string array cannot take a new row, so the add is refused with an Add Row box
		' and the count stays.
		Find(sample.OptionsControl, "radioButtonDataSourceArrayString").PerformClick()
		count = listView.Items.Count
		Find(sample.ContentControl, "buttonAddListView").PerformClick()
		Application.DoEvents()
		Assert.Equal(count, listView.Items.Count)
		Assert.Equal("Add Row", shown.Last())

		Find(sample.OptionsControl, "radioButtonDataSourceDataView").PerformClick()
		Click(listView, Centre(listView.Items(0).Bounds.BoundsOuter))
		' Bogus text in the third column is refused with a Label Edit box, while an edit of the
		' first column reaches the grid.
		EditSelected(listView, 2, "bogus", Keys.Enter)
		Assert.Equal("Label Edit", shown.Last())
		Assert.Equal("4:3", listView.Items(0).SubItems(2).Text)
		EditSelected(listView, 0, "XGA2", Keys.Enter)
		Assert.Equal("XGA2", grid.Rows(0).Cells(0).Value)
	End Sub

	<Fact>
	Public Sub DataBindingLabelEditsReachTheSourceAndSortByTheirNewValue()
		Dim sample As SampleControl = Open("Data Binding")
		Dim listView As BetterListView = sample.ListView
		Dim grid As DataGridView = sample.ContentControl.Controls.OfType(Of DataGridView)().Single()

		' With a DataTable source the edit reaches the row and the grid, and the item keeps its
		' place.
		Find(sample.OptionsControl, "radioButtonDataSourceDataTable").PerformClick()
		Dim item As BetterListViewItem = listView.Items(1)
		Click(listView, Centre(item.Bounds.BoundsOuter))
		EditSelected(listView, 1, "Ana T", Keys.Enter)
		Assert.Same(item, listView.Items(1))
		Assert.Equal("Ana T", CType(listView.DataSource, DataTable).Rows(1)("ContactName"))
		Assert.Equal("Ana T", grid.Rows(1).Cells("ContactName").Value)

		' With a list of persons the edited value, not the old one, decides the order once the
		' second header is clicked.
		Find(sample.OptionsControl, "radioButtonDataSourceListPerson").PerformClick()
		Click(listView, Centre(listView.Items(2).Bounds.BoundsOuter))
		EditSelected(listView, 1, "33", Keys.Enter)
		Click(listView, Header(listView, 1))
		Assert.Equal({"Joshua Grant", "Alice Bowman", "Oleg Kandinskij", "Norman Osbourne", "Lucy Linsey"}, listView.Items.Select(Function(i) i.Text))
	End Sub

	<Fact>
	Public Sub ALinkReactsOnlyOnItsText()
		Dim listView As BetterListView = Open("Links").ListView
		Dim bounds As BetterListViewItemBounds = listView.Items(0).Bounds
		Dim text As Rectangle = bounds.SubItemBounds(0).BoundsText
		' One point is near the row's right edge, the other on the text; a move before each click
		' updates hover, and only the text click shows a box.
		For Each point As Point In {New Point(bounds.BoundsOuter.Right - 10, text.Top + 2), Centre(text)}
			Raise(listView, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, point.X, point.Y, 0))
			Click(listView, point)
		Next
		Assert.Single(shown)
	End Sub

	<Fact>
	Public Sub GroupsShowExpandButtonsAsTheOptionSays()
		Dim sample As SampleControl = Open("Groups")
		Find(sample.OptionsControl, "checkBoxShowExpandButtons").Checked = False
		Assert.False(sample.ListView.ShowGroupExpandButtons)
	End Sub

	<Fact>
	Public Sub LabelEditOfABirthDateReKeysItAndEscapeCancels()
		Dim listView As BetterListView = Open("Label Edit").ListView
		Dim item As BetterListViewItem = listView.Items(1)
		Click(listView, Centre(item.Bounds.BoundsOuter))

		' A valid date becomes the sub-item's key; invalid text leaves both the key and the shown
		' text as they were.
		EditSelected(listView, 1, "01/01/1990", Keys.Enter)
		Assert.Equal(New Date(1990, 1, 1), item.SubItems(1).Key)
		EditSelected(listView, 1, "not a date", Keys.Enter)
		Assert.Equal(New Date(1990, 1, 1), item.SubItems(1).Key)
		Assert.Equal("01/01/1990", item.SubItems(1).Text)

		' Escape cancels the name edit, keeping the old text.
		EditSelected(listView, 0, "Nobody", Keys.Escape)
		Assert.Equal("Jan Hejda", item.Text)
	End Sub

End Class
