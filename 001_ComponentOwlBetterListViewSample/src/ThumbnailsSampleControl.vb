' Declares the thumbnails sample, flagged RequiresLicense, adding nothing to the SampleControl
' base class.
Imports ComponentOwl.Samples
Imports System.ComponentModel

<SampleControl("Thumbnails", "Main features", "View for showing images of arbitrary sizes.", SampleOptions.RequiresLicense)> _
<ToolboxItem(False)> _
Friend NotInheritable Class ThumbnailsSampleControl
   Inherits SampleControl
End Class
