' Declares the tooltips sample, flagged with SampleOptions.RequiresMono, adding no members beyond
' SampleControl.
Imports ComponentOwl.Samples
Imports System.ComponentModel

<ToolboxItem(False)> _
<SampleControl("Tooltips", "Main features", "How to display tooltips on every part of the control.", SampleOptions.RequiresMono)> _
Friend NotInheritable Class ToolTipsSampleControl
   Inherits SampleControl
End Class
