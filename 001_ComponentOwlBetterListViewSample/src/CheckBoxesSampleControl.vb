Imports System.ComponentModel
Imports ComponentOwl.Samples
''' <summary>
''' Sample that shows how to set and customize check boxes.
''' </summary>
<ToolboxItem(False)> _
<SampleControl("Three-state Check Boxes", "Main features", "Working with three-state check boxes. Check boxes can have a custom appearance.", SampleOptions.IsPrintable)> _
Friend NotInheritable Class CheckBoxesSampleControl
    Inherits SampleControl
#Region "Constructor"
    ''' <summary>
    ''' Builds no list view and calls no SetControls. The attribute marks this sample as printable.
    ''' </summary>
    Public Sub New()
    End Sub
#End Region
End Class
