' Registers the sorting sample under "Main features" and hosts a SortSampleContentControl, passing
' both its inner list and the content control itself to SetControls.
Imports ComponentOwl.Samples
Imports System.ComponentModel

<SampleControl("Sorting", "Main features", "Using multi-column sorting and custom item comparers.")> _
<ToolboxItem(False)> _
Friend NotInheritable Class SortSampleControl
   Inherits SampleControl
   Public Sub New()
      Dim sampleControl As New SortSampleContentControl

      SetControls(sampleControl.ListViewComponent, sampleControl, Nothing)
   End Sub
End Class
