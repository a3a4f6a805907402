' Subclasses BetterListView to paint on top of its default rendering. The constructor loads
' embedded PNG resources once, and the drawing overrides reuse them. Most overrides call the base
' method first and then paint over its result. Some set flags on the event arguments before the
' base call to switch off parts of the default drawing. The custom painting is chosen purely by
' index (column 1, group 1, items 1 to 3), so the list contents must be arranged to match. Each
' brush, pen, path and font created while painting is disposed within the same call.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Custom-drawn internal representation of a <see cref="BetterListView" />.
''' </summary>
<ToolboxItem(False)>
Friend NotInheritable Class OwnerDrawBetterListView
  Inherits BetterListView


  Private Const PathIconBackground As String = "ComponentOwl.BetterListView.Samples.VB.ownerdraw-icon-background.png"

  Private Const PathIconItem As String = "ComponentOwl.BetterListView.Samples.VB.ownerdraw-icon-item.png"

  Private Const PathIconExpando As String = "ComponentOwl.BetterListView.Samples.VB.ownerdraw-icon-expando.png"

  Private Const SizeImageBackground As Integer = 320

  Private Const SizeExpandButton As Integer = 16

  Private Const SpacingSeparator As Integer = 8

  Private ReadOnly imageBackground As Image

  Private ReadOnly imageItem As Image

  Private ReadOnly imageListExpando As ImageList


  ''' <summary>
  ''' Initializes a new instance of the <see cref="OwnerDrawBetterListView" /> class.
  ''' </summary>
  Public Sub New()
    Dim assemblyThis As Assembly = Assembly.GetExecutingAssembly()

    imageBackground = Image.FromStream(assemblyThis.GetManifestResourceStream(PathIconBackground))
    imageItem = Image.FromStream(assemblyThis.GetManifestResourceStream(PathIconItem))

    imageListExpando = New ImageList() With {
        .ColorDepth = ColorDepth.Depth32Bit,
        .ImageSize = New Size(SizeExpandButton, SizeExpandButton)
    }
    ' AddStrip cuts the strip image into 16x16 images because ImageSize is set first; a
    ' 48-pixel-wide strip yields three images.
    imageListExpando.Images.AddStrip(Image.FromStream(assemblyThis.GetManifestResourceStream(PathIconExpando)))
  End Sub


  ''' <summary>
  ''' Modifies the drawing of background of <see cref="BetterListView" />.
  ''' </summary>
  ''' <param name="graphics">
  ''' A <see cref="Graphics" /> used for drawing.
  ''' </param>
  Protected Overrides Sub DrawingRedrawCore(graphics As Graphics)
    MyBase.DrawingRedrawCore(graphics)

    ' The invalidated rectangle limits the overlay to the area being repainted; when it is empty,
    ' the whole inner client area is used instead.
    Dim clipBounds As Rectangle = InvalidationInfo.Region

    If clipBounds.IsEmpty Then
      clipBounds = ClientRectangleInner
    End If
    ' ResetClip afterwards restores an unclipped Graphics, so drawing after this override is not
    ' confined to the invalidated rectangle.
    graphics.SetClip(clipBounds)
    ' Shift binds looser than subtraction, so the offset is (size - 320) / 2, which centres the
    ' image; a 640x480 client gives x = 160, y = 80.
    graphics.DrawImage(imageBackground, New Rectangle(ClientSize.Width - SizeImageBackground >> 1, ClientSize.Height - SizeImageBackground >> 1, SizeImageBackground, SizeImageBackground), 0, 0, imageBackground.Width, imageBackground.Height, GraphicsUnit.Pixel)
    graphics.ResetClip()
  End Sub

  ''' <summary>
  ''' Modifies the drawing of background of <see cref="BetterListView" />.
  ''' </summary>
  ''' <param name="eventArgs">
  ''' A <see cref="BetterListViewDrawBackgroundEventArgs" /> that contains the event data.
  ''' </param>
  Protected Overrides Sub OnDrawBackground(eventArgs As BetterListViewDrawBackgroundEventArgs)
    ' The weave hatch is painted first, then covered by a gradient from opaque to half-transparent
    ' window colour at 45 degrees, so the pattern shows more strongly toward one corner.
    Dim brushHatch As Brush = New HatchBrush(HatchStyle.Weave, Color.Gray, SystemColors.Window)
    eventArgs.Graphics.FillRectangle(brushHatch, eventArgs.BackgroundBounds)
    brushHatch.Dispose()

    Dim brushBackground As Brush = New LinearGradientBrush(eventArgs.BackgroundBounds, SystemColors.Window, Color.FromArgb(128, SystemColors.Window), 45.0!)
    eventArgs.Graphics.FillRectangle(brushBackground, eventArgs.BackgroundBounds)
    brushBackground.Dispose()
  End Sub

  ''' <summary>
  ''' Modifies the drawing of column headers in <see cref="BetterListView" />.
  ''' </summary>
  ''' <param name="eventArgs">
  ''' A <see cref="BetterListViewDrawColumnHeaderEventArgs" /> that contains the event data.
  ''' </param>
  Protected Overrides Sub OnDrawColumnHeader(eventArgs As BetterListViewDrawColumnHeaderEventArgs)
    MyBase.OnDrawColumnHeader(eventArgs)

    ' Only the second column is tinted, on top of the header the base method has already drawn.
    If eventArgs.ColumnHeader.Index <> 1 Then
      Return
    End If

    Dim boundsOuter As Rectangle = eventArgs.ColumnHeaderBounds.BoundsOuter

    ' A gradient brush cannot be built on a zero-width or zero-height rectangle, so collapsed
    ' headers are skipped.
    If boundsOuter.Width <= 0 OrElse eventArgs.ColumnHeaderBounds.BoundsOuter.Height <= 0 Then
      Return
    End If

    Dim brush As Brush = New LinearGradientBrush(eventArgs.ColumnHeaderBounds.BoundsOuter, Color.FromArgb(64, Color.Green), Color.Transparent, LinearGradientMode.Vertical)
    eventArgs.Graphics.FillRectangle(brush, eventArgs.ColumnHeaderBounds.BoundsOuter)
    brush.Dispose()
  End Sub

  ''' <summary>
  ''' Modifies the drawing of groups in <see cref="BetterListView" />.
  ''' </summary>
  ''' <param name="eventArgs">
  ''' A <see cref="BetterListViewDrawGroupEventArgs" /> that contains the event data.
  ''' </param>
  Protected Overrides Sub OnDrawGroup(eventArgs As BetterListViewDrawGroupEventArgs)
    ' The flags must be cleared before the base call so the base method skips the expand button
    ' and separator for this group; a dotted line is drawn in place of the separator.
    Dim isOwnerDrawnGroup As Boolean = eventArgs.Group.Index = 1

    If isOwnerDrawnGroup Then
      eventArgs.DrawExpandButton = False
      eventArgs.DrawSeparator = False
    End If

    MyBase.OnDrawGroup(eventArgs)

    If eventArgs.Group.Index <> 1 Then
      Return
    End If

    Dim brush As Brush = New LinearGradientBrush(eventArgs.GroupBounds.BoundsSelection, Color.FromArgb(64, Color.Orange), Color.Transparent, LinearGradientMode.Vertical)
    eventArgs.Graphics.FillRectangle(brush, eventArgs.GroupBounds.BoundsSelection)
    brush.Dispose()

    ' The line runs 8 pixels clear of the text and of the inner right edge; with the text ending
    ' at 150 and the inner right at 400, it spans 158 to 392.
    Dim verticalSeparatorLeft As Integer = eventArgs.GroupBounds.BoundsText.Right + SpacingSeparator
    Dim verticalSeparatorRight As Integer = eventArgs.GroupBounds.BoundsInner.Right - SpacingSeparator

    ' When the text leaves no room for the line, nothing further is drawn.
    If verticalSeparatorLeft >= verticalSeparatorRight Then
      Return
    End If

    Dim pen As Pen = New Pen(Color.FromArgb(128, Color.Coral), 3.0!)
    ' The line sits at the vertical midpoint; with Top 20 and Bottom 44, (20 + 44) >> 1 = 32.
    Dim verticalSeparatorCenter As Integer = eventArgs.GroupBounds.BoundsInner.Top + eventArgs.GroupBounds.BoundsInner.Bottom >> 1
    pen.DashStyle = DashStyle.Dot
    eventArgs.Graphics.DrawLine(pen, verticalSeparatorLeft, verticalSeparatorCenter, verticalSeparatorRight, verticalSeparatorCenter)
    pen.Dispose()
  End Sub

  ''' <summary>
  ''' Modifies the drawing of items <see cref="BetterListView" />.
  ''' </summary>
  ''' <param name="eventArgs">
  ''' A <see cref="BetterListViewDrawItemEventArgs" /> that contains the event data.
  ''' </param>
  Protected Overrides Sub OnDrawItem(eventArgs As BetterListViewDrawItemEventArgs)
    ' The default text of item 2 is suppressed before the base call because an outlined version is
    ' drawn in its place below.
    If eventArgs.Item.Index = 2 Then
      eventArgs.DrawText = False
    End If

    MyBase.OnDrawItem(eventArgs)

    If eventArgs.Item.Index = 1 Then
      For offshoot As Integer = 2 To 4
        ' The item image is drawn three times, at 2, 3 and 4 image widths from the left edge, and
        ' stretched to the item height; a 16-pixel image lands at x offsets 32, 48 and 64.
        eventArgs.Graphics.DrawImage(imageItem, New Rectangle(eventArgs.ItemBounds.BoundsInner.Left + offshoot * imageItem.Width, eventArgs.ItemBounds.BoundsInner.Top, imageItem.Width, eventArgs.ItemBounds.BoundsInner.Height), 0.0!, 0.0!, CSng(imageItem.Width), CSng(imageItem.Height), GraphicsUnit.Pixel)
      Next
    End If

    If eventArgs.Item.Index <> 2 Then
      Return
    End If

    ' The previous smoothing mode is saved and restored at the end, so later items are drawn with
    ' the original mode.
    Dim smoothingModeOld As SmoothingMode = eventArgs.Graphics.SmoothingMode
    eventArgs.Graphics.SmoothingMode = SmoothingMode.HighQuality
    Dim path As GraphicsPath = New GraphicsPath()
    Dim boundsText As Rectangle = eventArgs.ItemBounds.SubItemBounds(0).BoundsInner
    Dim font As Font = New Font(eventArgs.Item.Font.FontFamily, eventArgs.Item.Font.Size, eventArgs.Item.Font.Style)
    ' The text is measured wrapped to the first sub-item's width; this size is used to centre the
    ' outline.
    Dim sizeText As Size = Size.Ceiling(eventArgs.Graphics.MeasureString(eventArgs.Item.Text, font, boundsText.Width, StringFormat.GenericDefault))

    ' AddString takes its size in pixels, so points are converted with DpiY / 72; 9 pt at 96 dpi
    ' gives 12. The vertical offset is clamped at 0, so text taller than the cell starts at its
    ' top.
    path.AddString(eventArgs.Item.Text, font.FontFamily, CInt(font.Style), eventArgs.Graphics.DpiY * font.Size / 72.0!, New Point(boundsText.Left + (boundsText.Width - sizeText.Width >> 1), boundsText.Top + Math.Max(boundsText.Height - sizeText.Height >> 1, 0)), StringFormat.GenericDefault)
    Dim pen As Pen = New Pen(Color.FromArgb(192, eventArgs.Item.ForeColor))
    eventArgs.Graphics.DrawPath(pen, path)
    pen.Dispose()
    path.Dispose()
    font.Dispose()
    eventArgs.Graphics.SmoothingMode = smoothingModeOld
  End Sub

  ''' <summary>
  ''' Item 3 gets a diagonal blue-to-transparent tint over the background the base method has drawn.
  ''' </summary>
  Protected Overrides Sub OnDrawItemBackground(eventArgs As BetterListViewDrawItemBackgroundEventArgs)
    MyBase.OnDrawItemBackground(eventArgs)

    If eventArgs.Item.Index <> 3 Then
      Return
    End If

    Dim brush As Brush = New LinearGradientBrush(eventArgs.ItemBounds.BoundsInner, Color.FromArgb(64, Color.Blue), Color.Transparent, LinearGradientMode.ForwardDiagonal)
    eventArgs.Graphics.FillRectangle(brush, eventArgs.ItemBounds.BoundsInner)
    brush.Dispose()
  End Sub
End Class
