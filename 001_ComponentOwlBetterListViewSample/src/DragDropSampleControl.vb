Imports System.ComponentModel
Imports ComponentOwl.Samples

''' <summary>
''' Hosts <see cref="DragDropContentControl" />: two lists that exchange items, a star that creates
''' items and a recycle bin that deletes them.
''' </summary>
<ToolboxItem(False)> _
<SampleControl("Drag and Drop", "Main features", "Dragging items within and between lists, creating items by dropping and deleting them on a recycle bin.")> _
Friend NotInheritable Class DragDropSampleControl
	Inherits SampleControl

	Public Sub New()
		Dim contentControl As New DragDropContentControl()
		SetControls(contentControl.ListView, contentControl, Nothing)
	End Sub

End Class
