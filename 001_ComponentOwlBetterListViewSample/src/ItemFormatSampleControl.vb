' Registers the item formatting sample under "Other features" with view restore on selection
' change; its constructor sets up nothing.
Imports System.ComponentModel
Imports ComponentOwl.Samples

<ToolboxItem(False)> _
<SampleControlAttribute("Item/Sub-Item Formatting", "Other features", "How to format item and sub-item labels with custom text.", SampleOptions.RestoreViewOnSelectionChange)> _
Friend NotInheritable Class ItemFormatSampleControl
	Inherits SampleControl
	Public Sub New()

	End Sub
End Class
