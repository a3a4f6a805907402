' Lets items be dragged between two list views, created by dragging from one panel and deleted by
' dropping on another. The constructor loads embedded images, configures both lists, gives each
' four items and attaches the same three handlers to both. A drop arrives either through ItemDrop,
' when it lands on an item, or through plain DragDrop. Both routes lead to DropItem, which moves,
' copies or links items according to the effect that BetterListViewDragDropEffectSetting chose
' from the modifier keys. GetSourceListView turns the source name carried in the drag data back
' into one of the two lists.
Imports ComponentOwl.BetterListView
Imports ComponentOwl.Samples
Imports System.Reflection

''' <summary>Before using this Content Control, don't forget to add BetterListView assembly to your Toolbox.</summary>
<System.ComponentModel.ToolboxItem(False)> _
Friend NotInheritable Partial Class DragDropContentControl
	Inherits UserControl
	''' <summary>Current number of created item.</summary>
	Private itemNumber As Int32

	''' <summary>
	''' Prefix joined to a file name to form a manifest resource name, for example PathResourcesBase
	''' &amp; "DocumentNew.png".
	''' </summary>
	Private Const PathResourcesBase As String = "ComponentOwl.BetterListView.Samples.VB."

	''' <summary>Image resource loaded from Assembly Manifest.</summary>
	Private ReadOnly imageDocumentNew As Image

	''' <summary>Handles initialization of content controls.
	''' Load of images is made from executable assembly manifest.</summary>
	Public Sub New()
		InitializeComponent()

		'no worry about embedded resource loading security, because ComponentOwl Sample are public and open
		Dim runningAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()

		' Kept in a field because every item created in PanelCreateItemMouseMove reuses this one
		' image.
		imageDocumentNew = Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "DocumentNew.png"))

		panelCreateItem.BackgroundImage = Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "ItemCreate.png"))
		panelCreateItem.BackgroundImageLayout = ImageLayout.Center
		panelDeleteItem.BackgroundImage = Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "ItemDelete.png"))
		panelDeleteItem.BackgroundImageLayout = ImageLayout.Center

		With listViewPredefined
			' Both lists enter update mode here and leave it at the EndUpdate calls below, so all
			' property changes and added items are applied as one batch.
			.BeginUpdate()

			listViewCustom.BeginUpdate()

			.AutoSizeItemsInDetailsView = True


			' In this block the drag and drop settings are set only on listViewPredefined, not on
			' listViewCustom.
			.AllowedDragEffects = DragDropEffects.Copy Or DragDropEffects.Move Or DragDropEffects.Link Or DragDropEffects.Scroll
			.AllowDrag = True

			.AllowDrop = True

			.Font = WinFormsUtils.CreateFont()
			.FullRowSelect = True
			.HideSelection = False
			.View = BetterListViewView.Details

			listViewCustom.AutoSizeItemsInDetailsView = True
			listViewCustom.Font = WinFormsUtils.CreateFont()
			listViewCustom.FullRowSelect = True
			listViewCustom.HideSelection = False
			listViewCustom.View = BetterListViewView.Details

			.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "1.png")), "Train")
			.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "2.png")), "Sailboat")
			.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "3.png")), "Helicopter")
			.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "4.png")), "Sports Car")

			listViewCustom.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "5.png")), "Red")
			listViewCustom.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "6.png")), "Green")
			listViewCustom.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "7.png")), "Blue")
			listViewCustom.Items.Add(Image.FromStream(runningAssembly.GetManifestResourceStream(PathResourcesBase & "8.png")), "Black")

			.EndUpdate()

			listViewCustom.EndUpdate()

		End With

		' The handlers are shared by both lists and find the list they are working on by casting
		' the sender.
		AddHandler listViewPredefined.DragDropEffectSetting, New BetterListViewDragDropEffectSettingEventHandler(AddressOf BetterListViewDragDropEffectSetting)
		AddHandler listViewCustom.DragDropEffectSetting, New BetterListViewDragDropEffectSettingEventHandler(AddressOf BetterListViewDragDropEffectSetting)

		AddHandler listViewPredefined.ItemDrop, New BetterListViewItemDropEventHandler(AddressOf BetterListViewItemDrop)
		AddHandler listViewCustom.ItemDrop, New BetterListViewItemDropEventHandler(AddressOf BetterListViewItemDrop)

		AddHandler listViewPredefined.DragDrop, AddressOf BetterListViewDragDrop
		AddHandler listViewCustom.DragDrop, AddressOf BetterListViewDragDrop
	End Sub

	Private Sub BetterListViewDragDropEffectSetting(ByVal obj As Object, ByVal eventArgs As BetterListViewDragDropEffectSettingEventArgs)
		' When items are reordered inside one list, the effect the library chose is left
		' unchanged.
		If eventArgs.IsItemReorder Then
			Return
		End If

		' Ctrl is tested before Alt, so Ctrl+Alt gives Copy. With no modifier the effect is Move.
		Dim pressedKeys As Keys = Control.ModifierKeys

		If (pressedKeys And Keys.Control) = Keys.Control Then
			eventArgs.Effect = DragDropEffects.Copy
		ElseIf (pressedKeys And Keys.Alt) = Keys.Alt Then
			eventArgs.Effect = DragDropEffects.Link
		Else
			eventArgs.Effect = DragDropEffects.Move
		End If
	End Sub

	Private Sub BetterListViewItemDrop(ByVal obj As Object, ByVal eventArgs As BetterListViewItemDropEventArgs)
		' The drop arguments go on to DropItem as DragEventArgs, and DropItem casts them back to
		' read the target item and drop part.
		DropItem(DirectCast(obj, BetterListView), eventArgs)
	End Sub

	Private Sub BetterListViewDragDrop(ByVal obj As Object, ByVal eventArgs As DragEventArgs)
		Dim targetListView As BetterListView = DirectCast(obj, BetterListView)

		' An empty list always goes on to DropItem. A non-empty list does so only when external
		' drop display is not enabled.
		If targetListView.Items.Count <> 0 AndAlso targetListView.ItemDropDisplayExternal = BetterListViewDragDropDisplay.Enable Then
			Return
		End If

		' Only drops whose hit test reports the content area are handled.
		If targetListView.HitTest().Locations <> BetterListViewHitTestLocations.ContentArea Then
			Return
		End If

		DropItem(targetListView, eventArgs)
	End Sub

	Public ReadOnly Property ListView() As BetterListView
		Get
			' Gives outside code access to the custom list only.
			Return listViewCustom
		End Get
	End Property

	Private Sub PanelCreateItemMouseMove(ByVal obj As Object, ByVal eventArgs As MouseEventArgs) Handles panelCreateItem.MouseMove
		If eventArgs.Button = MouseButtons.Left Then
			' The counter is read before it is incremented, so the first item is "New Item 0".
			' Each left-button mouse move makes a new item, even if that drag is then cancelled.
			Dim newItem As BetterListViewItem = New BetterListViewItem(imageDocumentNew, String.Format("New Item {0}", itemNumber))
			itemNumber += 1
			' The item itself is the drag data. DropItem's second branch picks it up by the
			' BetterListViewItem type, and the only effect allowed is Move.
			DoDragDrop(newItem, DragDropEffects.Move)
		End If
	End Sub

	Private Sub PanelDeleteItemDragEnter(ByVal obj As Object, ByVal eventArgs As DragEventArgs) Handles panelDeleteItem.DragEnter
		' Every drag that enters the delete panel is accepted as Move, so that DragDrop fires.
		eventArgs.Effect = DragDropEffects.Move
	End Sub

	Private Sub PanelDeleteItemDragDrop(ByVal obj As Object, ByVal eventArgs As DragEventArgs) Handles panelDeleteItem.DragDrop
		' Only list-item drag data deletes anything. A new item dragged from the create panel is
		' ignored.
		If eventArgs.Data.GetDataPresent(GetType(BetterListViewItemDragData)) Then
			Dim dragData As BetterListViewItemDragData = DirectCast(eventArgs.Data.GetData(GetType(BetterListViewItemDragData)), BetterListViewItemDragData)
			Dim sourceListView As BetterListView = Me.GetSourceListView(dragData.DragSourceName)

			' Drag data whose ID does not match the resolved list's current DragSourceID is
			' ignored, the same check that DropItem makes for Move.
			If Not dragData.DragSourceID.Equals(sourceListView.DragSourceID, StringComparison.Ordinal) Then
				Return
			End If

			' Removes the source list's currently selected items, not the items held in dragData.
			sourceListView.Items.RemoveRange(sourceListView.SelectedItems)
		End If
	End Sub

	Private Sub DropItem(ByVal listViewTarget As BetterListView, ByVal eventArgs As DragEventArgs)
		If eventArgs.Data.GetDataPresent(GetType(BetterListViewItemDragData)) Then
			Dim dragData As BetterListViewItemDragData = DirectCast(eventArgs.Data.GetData(GetType(BetterListViewItemDragData)), BetterListViewItemDragData)
			Dim sourceListView As BetterListView = Me.GetSourceListView(dragData.DragSourceName)

			' A drop onto the same list it came from shows a message and adds nothing.
			If sourceListView.Name.Equals(listViewTarget.Name, StringComparison.Ordinal) Then
				MessageBox.Show("Item dropped from the same control. You can use item reordering for this.")

				Return
			End If

			Dim itemsToAdd As New List(Of BetterListViewItem)()

			' Any other effect leaves itemsToAdd empty, so the insert or add below changes
			' nothing.
			Select Case eventArgs.Effect
				Case DragDropEffects.Move
					If Not dragData.DragSourceID.Equals(sourceListView.DragSourceID, StringComparison.Ordinal) Then
						MessageBox.Show("Cannot move items from control on another form.", "Move Items", MessageBoxButtons.OK, MessageBoxIcon.Information)

						Return
					End If

					' The original items are removed from the source, and clones of them are added
					' to the target.
					sourceListView.Items.RemoveRange(dragData.Items)

					itemsToAdd.AddRange(dragData.Items.CloneToArray())

				Case DragDropEffects.Copy
					itemsToAdd.AddRange(dragData.Items.CloneToArray())

				Case DragDropEffects.Link
					' A linked item keeps only the image and text, with an underlined copy of the
					' original font marking it as a link.
					For Each itemToClone As BetterListViewItem In dragData.Items
						Dim clonedItem As BetterListViewItem = New BetterListViewItem(itemToClone.Image, itemToClone.Text)
						clonedItem.Font = New Font(itemToClone.Font, FontStyle.Underline)

						itemsToAdd.Add(clonedItem)
					Next

			End Select

			Dim listItemEventArgs As BetterListViewItemDropEventArgs = TryCast(eventArgs, BetterListViewItemDropEventArgs)

			If listItemEventArgs IsNot Nothing AndAlso listItemEventArgs.Item IsNot Nothing Then
				' Before inserts at the target item's index, and any other part inserts after it.
				' For example, dropping after the item at index 2 inserts at 3.
				Dim dropAt As Int32 = (If((listItemEventArgs.ItemDropPart = BetterListViewDropPart.Before), listItemEventArgs.Item.Index, listItemEventArgs.Item.Index + 1))

				listViewTarget.Items.InsertRange(dropAt, itemsToAdd)

			Else
				' With no target item, as when the drop comes through plain DragDrop, the items
				' are appended at the end.
				listViewTarget.Items.AddRange(itemsToAdd)

			End If
		End If

		' Checked separately from the block above, and handles a single new item from the create
		' panel placed the same way.
		If eventArgs.Data.GetDataPresent(GetType(BetterListViewItem)) Then
			Dim newItem As BetterListViewItem = DirectCast(eventArgs.Data.GetData(GetType(BetterListViewItem)), BetterListViewItem)
			Dim listItemEventArgs As BetterListViewItemDropEventArgs = TryCast(eventArgs, BetterListViewItemDropEventArgs)

			If listItemEventArgs IsNot Nothing AndAlso listItemEventArgs.Item IsNot Nothing Then
				Dim insertAt As Int32 = (If((listItemEventArgs.ItemDropPart = BetterListViewDropPart.Before), listItemEventArgs.Item.Index, listItemEventArgs.Item.Index + 1))

				listViewTarget.Items.Insert(insertAt, newItem)
			Else
				listViewTarget.Items.Add(newItem)
			End If
		End If
	End Sub

	''' <summary>
	''' Compares names ordinally and throws ApplicationException for any name that is neither
	''' list's. Callers do not catch it, so the exception leaves the drop handler.
	''' </summary>
	Private Function GetSourceListView(ByVal sourceName As String) As BetterListView
		Dim sourceListView As BetterListView = Nothing

		If sourceName.Equals(listViewPredefined.Name, StringComparison.Ordinal) Then
			sourceListView = listViewPredefined

		ElseIf sourceName.Equals(listViewCustom.Name, StringComparison.Ordinal) Then
			sourceListView = listViewCustom

		Else
			Throw New ApplicationException(String.Format("Unknown drag data source: '{0}'.", sourceName))
		End If

		Return sourceListView
	End Function
End Class
