Imports System.Drawing.Drawing2D

''' <summary>
''' Custom-drawn <see cref="BetterListView" /> for displaying tasks.
''' </summary>
''' <remarks>
''' <para>Requires <see cref="TaskListViewColumnHeader" /> in columns.</para>
''' </remarks>
Friend NotInheritable Class TaskListView
	Inherits BetterListView


	''' <summary>
	''' Initializes a new instance of the <see cref="TaskListView" /> class.
	''' </summary>
	Public Sub New()
	End Sub

	''' <summary>
	''' Modifies the drawing of task items in <see cref="BetterListViewView.Details" /> view of <see cref="BetterListView" />.
	''' </summary>
	''' <param name="eventArgs">
	''' A <see cref="BetterListViewDrawItemEventArgs" /> that contains the event data. 
	''' </param>
	Protected Overrides Sub OnDrawItem(eventArgs As BetterListViewDrawItemEventArgs)
		' The base drawing runs first so the priority and progress bars are painted over it.
		MyBase.OnDrawItem(eventArgs)

		' In other views, sub-items are not laid out in columns.
		If Not View = BetterListViewView.Details Then
			' Not in 'Details' view - keep default drawing
			Return
		End If

		Dim graphics As Graphics = eventArgs.Graphics

		' Handle columns
		Dim column As TaskListViewColumnHeader
		Dim columnBounds As Rectangle
		Dim subItem As BetterListViewSubItem
		For Each subItem In eventArgs.Item.SubItems
			' This sub-item has no column, so drawing stops for the rest of the item.
			If subItem.Index >= Columns.Count Then
				Return
			End If
			columnBounds = eventArgs.ItemBounds.SubItemBounds(subItem.Index).BoundsInner
			If columnBounds.Width <= 0 OrElse columnBounds.Height <= 0 Then
				Continue For
			End If
			' Every column must be a TaskListViewColumnHeader, or DirectCast throws. Columns of
			' type None match no case and keep the default drawing.
			column = DirectCast(Columns(subItem.Index), TaskListViewColumnHeader)
			Select Case column.ColumnType
				Case TaskListViewColumnType.Priority
					' The bar is (widthBarOuter - 9) pixels wide and two thirds of the cell high. With
					' width > 9 and height > 3, both stay positive.
					If columnBounds.Width <= 9 OrElse columnBounds.Height <= 3 OrElse (Not TypeOf subItem.Key Is TaskPriority) Then
						Continue For
					End If
					Dim priority As TaskPriority = DirectCast(subItem.Key, TaskPriority)
					Dim colorBackground As Color
					Select Case priority
						Case TaskPriority.None
							colorBackground = Color.Empty
						Case TaskPriority.Low
							colorBackground = MixColors(Color.Green, Color.White, 64)
						Case TaskPriority.Medium
							colorBackground = MixColors(Color.Blue, Color.White, 64)
						Case TaskPriority.High
							colorBackground = MixColors(Color.Gold, Color.White, 64)
						Case TaskPriority.Urgent
							colorBackground = MixColors(Color.Red, Color.White, 64)
						Case Else
							' Adding a TaskPriority member needs a case here and in the text
							' switch below.
							Throw New ApplicationException(String.Format("Unknown task priority: '{0}'.", New Object() {priority}))
					End Select
					If Not colorBackground.IsEmpty Then
						' The bar's outer width is capped at 105 and centred. For a 200-pixel
						' cell, widthBarOuter is 105, the left offset is 4 + 47 = 51 and the bar is 96
						' wide.
						Dim widthBarOuter As Integer = Math.Min(columnBounds.Width, 105)
						' For an 18-pixel cell, the bar is 12 high.
						Dim heightBar As Integer = CInt(columnBounds.Height * 2 / 3)
						' columnBounds now holds the bar, so the priority text below is centred
						' and clipped to the bar, not to the cell.
						columnBounds = New Rectangle(columnBounds.Left + 4 + (columnBounds.Width - widthBarOuter >> 1), columnBounds.Top + (columnBounds.Height - heightBar >> 1), widthBarOuter - 9, heightBar)
						Dim boundsBarGradient As Rectangle = New Rectangle(columnBounds.Left, columnBounds.Top, columnBounds.Width, columnBounds.Height >> 1)
						' The gradient runs from the window colour to the midpoint of the window
						' and bar colours. For Low (191, 223, 191) on white, the end colour is
						' (223, 239, 223).
						Dim brushBarGradient As Brush = New LinearGradientBrush(boundsBarGradient, SystemColors.Window, Color.FromArgb(CInt(colorBackground.A), CInt(colorBackground.R) + SystemColors.Window.R >> 1, CInt(colorBackground.G) + SystemColors.Window.G >> 1, CInt(colorBackground.B) + SystemColors.Window.B >> 1), LinearGradientMode.Vertical)
						graphics.FillRectangle(brushBarGradient, boundsBarGradient)
						' The solid half takes the remaining height, so odd heights are covered:
						' 13 splits into 6 and 7.
						Dim boundsBarSolid As Rectangle = New Rectangle(columnBounds.Left, boundsBarGradient.Bottom, columnBounds.Width, columnBounds.Height - boundsBarGradient.Height)
						Dim brushBarSolid As Brush = New SolidBrush(colorBackground)
						graphics.FillRectangle(brushBarSolid, boundsBarSolid)
						' The border uses two thirds of each channel, so Low's 191 becomes 127.
						Dim penBorder As Pen = New Pen(Color.FromArgb(CInt(colorBackground.A), CInt(colorBackground.R * 2/3 ), CInt(colorBackground.G * 2/3), CInt(colorBackground.B * 2/3)))
						graphics.DrawRectangle(penBorder, columnBounds)
						brushBarGradient.Dispose()
						brushBarSolid.Dispose()
						penBorder.Dispose()
					End If
					Dim colorText As Color
					Dim text As String
					Select Case priority
						Case TaskPriority.None
							colorText = Color.Empty
							text = Nothing
						Case TaskPriority.Low
							colorText = Color.DarkGreen
							text = "Low"
						Case TaskPriority.Medium
							colorText = Color.DarkBlue
							text = "Medium"
						Case TaskPriority.High
							colorText = Color.DarkGoldenrod
							text = "High"
						Case TaskPriority.Urgent
							colorText = Color.Red
							text = "Urgent"
						Case Else
							Throw New ApplicationException(String.Format("Unknown task priority: '{0}'.", New Object() {priority}))
					End Select
					If text IsNot Nothing Then
						' The shift rounds toward negative infinity, so text wider than the bar
						' gets a negative offset and is cut off by the clip.
						Dim textSize As Size = Size.Ceiling(graphics.MeasureString(text, subItem.Font))
						Dim brushText As Brush = New SolidBrush(colorText)
						' The previous clip is restored afterwards, or later sub-items would be
						' clipped to this bar.
						Dim clip As Region = graphics.Clip
						graphics.IntersectClip(columnBounds)
						graphics.DrawString(text, subItem.Font, brushText, CSng(columnBounds.Left + (columnBounds.Width - textSize.Width >> 1)), CSng(columnBounds.Top + (columnBounds.Height - textSize.Height >> 1)))
						graphics.Clip = clip
						clip.Dispose()
						brushText.Dispose()
					End If
				Case TaskListViewColumnType.PercentDone
					' Progress is drawn only for a Short key, read as a percentage.
					If columnBounds.Width > 4 AndAlso columnBounds.Height > 4 AndAlso TypeOf subItem.Key Is Short Then
						Dim heightProgressBar As Integer = Math.Min(16, columnBounds.Height)
						' The bar is at most 16 pixels high, centred vertically, and 2 pixels
						' narrower than the cell.
						Dim boundsProgressBar As Rectangle = New Rectangle(columnBounds.Left, columnBounds.Top + (columnBounds.Height - heightProgressBar >> 1), columnBounds.Width - 2, heightProgressBar)
						Dim percentDone As Short = CShort(subItem.Key)
						' IsSupported reflects visual styles. Without them, the bar is painted by
						' hand.
						If ProgressBarRenderer.IsSupported Then
							' The chunk scales linearly. A 98-wide bar at 50 gives 50 * 97 \ 100 =
							' 48.
							Dim boundsProgressBarChunk As Rectangle = New Rectangle(boundsProgressBar.Left + 1, boundsProgressBar.Top + 1, percentDone * (boundsProgressBar.Width - 1) \ 100, boundsProgressBar.Height - 2)
							ProgressBarRenderer.DrawHorizontalBar(graphics, boundsProgressBar)
							ProgressBarRenderer.DrawHorizontalChunks(graphics, boundsProgressBarChunk)
						Else
							Dim boundsProgressBarChunk As Rectangle = New Rectangle(boundsProgressBar.Left + 1, boundsProgressBar.Top + 1, percentDone * (boundsProgressBar.Width - 1) \ 100, boundsProgressBar.Height - 1)
							graphics.FillRectangle(SystemBrushes.Window, boundsProgressBar)
							graphics.FillRectangle(SystemBrushes.Highlight, boundsProgressBarChunk)
							' The border is drawn last so it covers the edges of both fills.
							graphics.DrawRectangle(SystemPens.Control, boundsProgressBar)
						End If
					End If
			End Select
		Next
	End Sub

	''' <summary>
	''' Mixes two colors with given intensity.
	''' </summary>
	''' <param name="colorForeground">
	''' Foreground color (source) with which the <paramref name="colorBackground" /> will be mixed.
	''' </param>
	''' <param name="colorBackground">
	''' Background color (destination) over which the <paramref name="colorForeground" /> will be painted.
	''' </param>
	''' <param name="intensity">
	''' Intensity of <paramref name="colorForeground" /> over <paramref name="colorBackground" /> color. The higher the more colors
	''' will be mixed.
	''' </param>
	''' <returns>
	''' A result of <paramref name="colorBackground" /> mixed with <paramref name="colorForeground" />
	''' in a given <paramref name="intensity" />.
	''' </returns>
	Private Shared Function MixColors(colorForeground As Color, colorBackground As Color, intensity As Byte) As Color
		' Each channel is a weighted average: intensity/255 of the foreground and the rest of the
		' background. Green (0, 128, 0) over white at 64 gives (191, 223, 191). Alpha is always
		' opaque.
		Return Color.FromArgb(255, CInt((CInt(colorForeground.R) * intensity + CInt(colorBackground.R) * CByte((255 - intensity))) / 255), CInt((CInt(colorForeground.G) * intensity + CInt(colorBackground.G) * CByte((255 - intensity))) / 255), CInt((CInt(colorForeground.B) * intensity + CInt(colorBackground.B) * CByte((255 - intensity))) / 255))
	End Function

End Class
