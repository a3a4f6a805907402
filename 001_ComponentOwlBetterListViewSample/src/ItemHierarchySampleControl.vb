' Registers the item hierarchy sample under "Main features", restoring both view and state on
' selection change; its constructor builds no controls.
Imports System.ComponentModel
Imports ComponentOwl.Samples

<ToolboxItem(False)> _
<SampleControlAttribute("Item Hierarchy", "Main features", "Working with items in a tree structure.", SampleOptions.RestoreViewOnSelectionChange Or SampleOptions.RestoreStateOnSelectionChange)> _
Friend NotInheritable Class ItemHierarchySampleControl
	Inherits SampleControl
	Public Sub New()

	End Sub
End Class
