' Registers the item reordering sample under "Main features" with view restore on selection
' change; its constructor adds no controls.
Imports System.ComponentModel
Imports ComponentOwl.Samples

<ToolboxItem(False)> _
<SampleControlAttribute("Item Reordering", "Main features", "Changing item order by dragging items between themselves even within hierarchy and groups (if available).", SampleOptions.RestoreViewOnSelectionChange)> _
Friend NotInheritable Class ItemReorderSampleControl
	Inherits SampleControl
	Public Sub New()

	End Sub
End Class
