Imports System.ComponentModel
Imports ComponentOwl.Samples

''' <summary>
''' This control demonstrates custom sized items.
''' </summary>
<SampleControl("Custom Item Height", "Other features", "How to create items with custom height.", SampleOptions.DoubleBuffering)> _
<ToolboxItem(False)> _
Friend NotInheritable Class CustomHeightSampleControl
	Inherits SampleControl
	#Region "Construction"
	''' <summary>
	''' Creates a new instance of <see cref="CustomHeightSampleControl"/>.
	''' </summary>
	Public Sub New()
	End Sub
	#End Region
End Class
