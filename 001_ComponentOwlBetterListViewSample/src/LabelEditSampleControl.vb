' Registers the label-edit sample by building a LabelEditContentControl and handing its list view
' and the content control itself to SetControls.
Imports ComponentOwl.Samples

<System.ComponentModel.ToolboxItem(False)> _
<SampleControl("Label Edit", "Main features", "Item and sub-item label editing capabilities.")> _
Friend NotInheritable Class LabelEditSampleControl
	Inherits SampleControl

	Public Sub New()
		MyBase.New(512, 256, False)

		Dim content As New LabelEditContentControl()
		SetControls(content.ListViewControl, content, Nothing)
	End Sub

End Class
