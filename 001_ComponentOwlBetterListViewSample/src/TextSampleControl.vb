' Declares the text formatting sample, flagged with SampleOptions.RequiresMono, with nothing
' beyond SampleControl.
Imports ComponentOwl.Samples
Imports System.ComponentModel

<ToolboxItem(False)> _
<SampleControl("Text Formatting", "Main features", "Using various text trimming and wrapping methods.", SampleOptions.RequiresMono)> _
Friend NotInheritable Class TextSampleControl
   Inherits SampleControl
End Class
