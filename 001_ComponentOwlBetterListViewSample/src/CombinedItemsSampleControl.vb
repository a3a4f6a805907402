Imports System.ComponentModel
Imports ComponentOwl.Samples

''' <summary>
''' This control demonstrates how the <see cref="BetterListView"/> combines parent and child items with grouping.
''' </summary>
<SampleControl("Combined Items", "Main features", "How to combine parent and child items to behave like a single item.", SampleOptions.DoubleBuffering Or SampleOptions.VisualStyles)> _
<ToolboxItem(False)> _
Friend NotInheritable Class CombinedItemsSampleControl
	Inherits SampleControl
	#Region "Construction"
	''' <summary>
	''' Creates a new instance of <see cref="CombinedItemsSampleControl"/>.
	''' </summary>
	Public Sub New()
	End Sub
	#End Region
End Class
