' Declares the non-selectable items sample only through its SampleControl attribute, and its
' constructor adds no controls.
Imports ComponentOwl.Samples

<SampleControl("Non-selectable Items", "Main features", "How to make individual items non-selectable.", SampleOptions.DetailedWorkaround)> _
<System.ComponentModel.ToolboxItem(False)> _
Friend NotInheritable Class NonselectableItemsSampleControl
	Inherits SampleControl

	Public Sub New()
	End Sub

End Class
