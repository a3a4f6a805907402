' Declares the layout-properties sample only through its SampleControl attribute, and its
' constructor adds no controls.
Imports ComponentOwl.Samples

<System.ComponentModel.ToolboxItem(False)> _
<SampleControl("Layout Properties", "Main features", "Adjusting sizes, paddings and margins of control parts.", SampleOptions.DetailedTabs)> _
Friend NotInheritable Class LayoutSampleControl
	Inherits SampleControl

	Public Sub New()
	End Sub

End Class
