' Declares the multi-line items sample only through its SampleControl attribute, and its
' constructor adds no controls.
Imports ComponentOwl.Samples

<SampleControl("Multi-Line Items", "Main features", "Setting up multi-line text in columns, items, sub-items and groups.", SampleOptions.DetailedWorkaround)> _
<System.ComponentModel.ToolboxItem(False)> _
Friend NotInheritable Class MultiLineItemsSampleControl
	Inherits SampleControl

	Public Sub New()
	End Sub

End Class
