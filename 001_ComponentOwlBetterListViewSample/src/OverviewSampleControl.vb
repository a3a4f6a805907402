' Builds the main showcase: loads seven embedded images, fills a TaskListView with five typed
' columns, two groups and task rows, and wires three event handlers. AddTaskItem is the factory
' for task rows. Each row gets priority, date, percent and urgent sub-items whose Key values hold
' the typed data, and a sub-task inherits its parent's group. The urgent icon is shared between
' AddTaskItem, which sets it for urgent tasks, and ListViewMouseUp, which toggles it.
' ListViewCheckedItemsChanged uses the isUpdating flag to ignore events raised while it changes
' check states itself.
Imports System.Reflection
Imports ComponentOwl.Samples

<SampleControl("Overview", "", "Overall look and feel of the Better ListView control.", SampleOptions.DetailedTabsAndRenderers)> _
Friend NotInheritable Class OverviewSampleControl
	Inherits SampleControl

#Region "Paths to embedded resources"

	Private Const PathIconTasks As String = "ComponentOwl.BetterListView.Samples.VB.icon-tasks.png"
	Private Const PathIconTask As String = "ComponentOwl.BetterListView.Samples.VB.icon-task.png"
	Private Const PathIconSubtask As String = "ComponentOwl.BetterListView.Samples.VB.icon-subtask.png"
	Private Const PathIconNotes As String = "ComponentOwl.BetterListView.Samples.VB.icon-notes.png"
	Private Const PathIconCalendar As String = "ComponentOwl.BetterListView.Samples.VB.icon-calendar.png"
	Private Const PathIconUrgent As String = "ComponentOwl.BetterListView.Samples.VB.icon-urgent.png"
	Private Const PathImageBackground As String = "ComponentOwl.BetterListView.Samples.VB.image-background.jpg"

#End Region

#Region "Icons & Images"

	''' <summary>
	''' The images are loaded once in the constructor and the same instances are reused by many
	''' rows, columns and groups.
	''' </summary>
	Private ReadOnly iconTasks As Image
	Private ReadOnly iconTask As Image
	Private ReadOnly iconSubtask As Image
	Private ReadOnly iconNotes As Image
	Private ReadOnly iconCalendar As Image
	Private ReadOnly iconUrgent As Image
	Private ReadOnly imageBackground As Image

#End Region


	Public Sub New()
		MyBase.New(640, 640, False)

		Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
		' Each name must match an embedded resource, or the stream is Nothing and loading fails,
		' so all seven resources must be present for the sample to build.
		iconTasks = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconTasks))
		iconTask = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconTask))
		iconSubtask = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconSubtask))
		iconNotes = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconNotes))
		iconCalendar = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconCalendar))
		iconUrgent = Image.FromStream(executingAssembly.GetManifestResourceStream(PathIconUrgent))
		imageBackground = Image.FromStream(executingAssembly.GetManifestResourceStream(PathImageBackground))

		Dim listView As New TaskListView()
		listView.BeginUpdate()

		' The column positions matter later: 1 is Priority, 2 is Date Created and 4 is Urgent, and
		' the reorder handler keeps the name column at index 0.
		listView.Columns.AddRange(New BetterListViewColumnHeader() {
			New TaskListViewColumnHeader(TaskListViewColumnType.Name, "Task Name", 292),
			New TaskListViewColumnHeader(TaskListViewColumnType.Priority, "Priority", 72),
			New TaskListViewColumnHeader(TaskListViewColumnType.DateCreated, "Date Created", 112),
			New TaskListViewColumnHeader(TaskListViewColumnType.PercentDone, "% Done", 56),
			New TaskListViewColumnHeader(TaskListViewColumnType.Urgent, "!", 26)
		})
		' The Priority column can be resized only within 64 to 160 pixels.
		listView.Columns(1).MinimumWidth = 64
		listView.Columns(1).MaximumWidth = 160
		listView.Columns(2).Image = iconCalendar
		listView.Columns(4).AlignHorizontal = TextAlignmentHorizontal.Center

		listView.Groups.AddRange(New BetterListViewGroup() {
			New BetterListViewGroup() With {
				.Header = "Tasks for Phil",
				.Image = iconTasks
			},
			New BetterListViewGroup() With {
				.Header = "Tasks for Susan",
				.Image = iconTasks
			}
		})

		' Rows are appended in call order. A sub-task takes its parent's group and the subtask
		' icon. Sub-tasks follow their parent only because they are added right after it.
		Dim coffeeTask As BetterListViewItem = AddTaskItem(listView, "Fix cofee machine in sales dept", TaskPriority.High, New DateTime(2011, 7, 1), 33, 0, Nothing)

		' The notes row is built directly rather than through AddTaskItem, so it has no sub-items.
		' It takes the coffee task's group so that it lands in the same group, right after that
		' task.
		Dim notesItem As New BetterListViewItem("Notes: Maybe some rock-hard beans stuck in it.") With {
			.Font = New Font("Tahoma", 9.0F, FontStyle.Italic),
			.Image = iconNotes,
			.ForeColor = Color.Gray,
			.Group = coffeeTask.Group
		}
		listView.Items.Add(notesItem)
		' A groupIndex of 0 with no parent puts the row in the first group.
		AddTaskItem(listView, "Check Pete's tablet", TaskPriority.Medium, New DateTime(2011, 6, 20), 0, 0, Nothing)

		' Passing Nothing as the date leaves the date cell text empty with a Key of Date.MinValue.
		' Urgent priority gives the urgent cell the icon and a Key of True.
		Dim issuesTask As BetterListViewItem = AddTaskItem(listView, "Fix issues no. 314 - 316", TaskPriority.Urgent, Nothing, 0, 0, Nothing)
		' With a parent given, the groupIndex argument is ignored; the group and the subtask icon
		' come from issuesTask.
		AddTaskItem(listView, "Issue no. 314: The robotic cat keeps barking", TaskPriority.Low, New DateTime(2010, 5, 15), 20, 0, issuesTask)
		AddTaskItem(listView, "Issue no. 315: Tighten all the screws", TaskPriority.Low, New DateTime(2010, 5, 20), 45, 0, issuesTask)
		AddTaskItem(listView, "Issue no. 316: Fix automatic backup", TaskPriority.Low, New DateTime(2010, 4, 7), 7, 0, issuesTask)

		AddTaskItem(listView, "Replace fan in my notebook", TaskPriority.Medium, New DateTime(2011, 3, 10), 12, 0, Nothing)

		' A groupIndex of 1 puts this row and the rows below it in the second group.
		AddTaskItem(listView, "Golf on Monday!", TaskPriority.Medium, New DateTime(2011, 7, 25), 7, 1, Nothing)
		Dim pianoTask As BetterListViewItem = AddTaskItem(listView, "Learn piano", TaskPriority.High, New DateTime(2004, 1, 28), 50, 1, Nothing)
		AddTaskItem(listView, "Find a good teacher", TaskPriority.Low, New DateTime(2009, 3, 3), 60, 1, pianoTask)
		AddTaskItem(listView, "Buy a digital piano", TaskPriority.Low, New DateTime(2008, 1, 16), 0, 1, pianoTask)

		listView.BackColor = Color.White
		listView.BackgroundImage = imageBackground
		listView.BackgroundImageAlignment = ContentAlignment.BottomRight
		listView.BackgroundImageLayout = ImageLayout.None
		listView.ColumnReorderMode = BetterListViewColumnReorderMode.AllSubItems
		listView.FontColumns = WinFormsUtils.CreateFont(9)
		listView.FontItems = WinFormsUtils.CreateFont(10)
		listView.CheckBoxes = BetterListViewCheckBoxes.TwoState
		listView.LabelEdit = True
		listView.LabelEditActivation = BetterListViewLabelEditActivation.MouseClickOnSelected
		listView.ShowGroups = True
		listView.EndUpdate()

		AddHandler listView.ColumnReorder, AddressOf ListViewColumnReorder
		AddHandler listView.CheckedItemsChanged, AddressOf ListViewCheckedItemsChanged
		AddHandler listView.MouseUp, AddressOf ListViewMouseUp

		SetControls(listView, Nothing, Nothing)
	End Sub


#Region "Event handlers"

	''' <summary>
	''' Examples: dragging column 0 to position 3 has IndexSource 0, and dragging column 2 to
	''' position 0 has IndexTarget 0, so both are cancelled with a message. Moving column 2 to
	''' position 3 goes through.
	''' </summary>
	Private Sub ListViewColumnReorder(sender As Object, eventArgs As BetterListViewColumnReorderEventArgs)
		If eventArgs.IndexSource = 0 OrElse eventArgs.IndexTarget = 0 Then
			MessageBox.Show("'Task' column should be always the first column.", "Column Reorder", MessageBoxButtons.OK, MessageBoxIcon.Information)
			eventArgs.Cancel = True
		End If
	End Sub

	''' <summary>
	''' Set while the handler changes Checked itself, so that any CheckedItemsChanged raised by
	''' those changes returns at once instead of re-entering the loop.
	''' </summary>
	Private isUpdating As Boolean
	Private Sub ListViewCheckedItemsChanged(sender As Object, eventArgs As BetterListViewCheckedItemsChangedEventArgs)
		If isUpdating Then
			Return
		End If

		isUpdating = True

		Dim listView As TaskListView = DirectCast(sender, TaskListView)
		listView.BeginUpdate()

		' Items and OldCheckStates are read by the same index, so OldCheckStates(i) is the
		' previous state of Items(i).
		For i As Integer = 0 To eventArgs.Items.Count - 1
			Dim item As BetterListViewItem = eventArgs.Items(i)
			' Only a change to Indeterminate is undone: an item previously Checked gets Checked =
			' True, and one previously Unchecked gets False. Changes to Checked or Unchecked pass
			' through untouched.
			If eventArgs.NewCheckState = CheckState.Indeterminate Then
				item.Checked = eventArgs.OldCheckStates(i) = CheckState.Checked
			End If
		Next

		listView.EndUpdate()

		isUpdating = False
	End Sub

	''' <summary>
	''' Toggles the urgent flag only when the mouse is released over the Urgent cell of the one
	''' selected row.
	''' </summary>
	Private Sub ListViewMouseUp(sender As Object, e As MouseEventArgs)
		Dim listView As BetterListView = DirectCast(sender, BetterListView)

		Dim subItem As BetterListViewSubItem = listView.GetSubItemAt(e.Location)
		If subItem Is Nothing Then
			Return
		End If

		' The sub-item's Index is used as its column index. The DirectCast assumes every column is
		' a TaskListViewColumnHeader, which holds for the five added in the constructor.
		If DirectCast(listView.Columns(subItem.Index), TaskListViewColumnHeader).ColumnType <> TaskListViewColumnType.Urgent Then
			Return
		End If

		Dim selectedItems As BetterListViewSelectedItemCollection = listView.SelectedItems
		If selectedItems.Count <> 1 Then
			Return
		End If
		' A click on the Urgent cell of any row other than the sole selected one does nothing.
		If Not Object.ReferenceEquals(selectedItems(0), subItem.Item) Then
			Return
		End If

		listView.BeginUpdate()
		' Example: a cell showing the icon loses it and gets a Key of False; an empty cell gains
		' iconUrgent and gets a Key of True. The Key mirrors the icon the same way AddTaskItem
		' sets it.
		subItem.Image = If(subItem.Image IsNot Nothing, Nothing, iconUrgent)
		subItem.Key = Not (subItem.Image Is Nothing)
		listView.EndUpdate()
	End Sub

#End Region


#Region "Construction of sample items"

	''' <summary>
	''' Creates one task row, adds it to the list and returns it so it can be passed back as a
	''' parent. The four sub-items are added in the order of columns 1 to 4. Only the date sub-item
	''' gets text; the priority and percent sub-items get only a Key, and the urgent sub-item gets
	''' an optional icon and a Boolean Key. With no parent, groupIndex must be 0 or 1, since only
	''' two groups exist.
	''' </summary>
	Private Function AddTaskItem(listView As TaskListView, name As String, priority As TaskPriority, creationDate As Date?, percentDone As Short, groupIndex As Integer, parentTaskItem As BetterListViewItem) As BetterListViewItem
		Dim subItemPriority As New BetterListViewSubItem() With {
			.AlignHorizontal = TextAlignmentHorizontal.Center,
			.Key = priority
		}
		Dim subItemDateCreated As New BetterListViewSubItem() With {
			.AlignHorizontal = TextAlignmentHorizontal.Center,
			.Key = If(creationDate.HasValue, creationDate.Value, Date.MinValue),
			.Text = If(Not creationDate.HasValue, String.Empty, creationDate.Value.ToShortDateString())
		}
		Dim subItemPercentDone As New BetterListViewSubItem() With {
			.Key = percentDone
		}
		Dim subItemUrgent As New BetterListViewSubItem() With {
			.Image = If(priority = TaskPriority.Urgent, iconUrgent, Nothing),
			.Key = priority = TaskPriority.Urgent
		}

		' A sub-task copies its parent's group and uses the subtask icon; a top-level task uses
		' Groups(groupIndex) and the task icon.
		Dim item As New BetterListViewItem(name) With {
			.Group = If(parentTaskItem IsNot Nothing, parentTaskItem.Group, listView.Groups(groupIndex)),
			.Image = If(parentTaskItem IsNot Nothing, iconSubtask, iconTask),
			.UseItemStyleForSubItems = False
		}
		item.SubItems.AddRange(New BetterListViewSubItem() {subItemPriority, subItemDateCreated, subItemPercentDone, subItemUrgent})
		listView.Items.Add(item)

		Return item
	End Function

#End Region
End Class
