' Shows how images and text can be aligned by building a grouped list whose columns, groups, items
' and sub-items each use a different alignment setting. Three embedded PNG images are loaded first
' and reused across many elements. Columns, groups and items are then added inside one
' BeginUpdate/EndUpdate pair. Items refer to groups by index, so the groups must be added before
' the items. No options panel is supplied.
Imports System.ComponentModel
Imports System.Reflection
Imports ComponentOwl.Samples

''' <summary>
''' This control demonstrates content alignment.
''' </summary>
<SampleControl("Content Alignment", "Main features", "How to arbitrarily align images and text in column headers, items, sub-items and groups.")> _
<ToolboxItem(False)> _
Friend NotInheritable Class ContentAlignmentSampleControl
	Inherits SampleControl
	#Region "Fields"
	''' <summary>
	''' The column header icon resource path.
	''' </summary>
	Private Const PathImageColumn As String = "ComponentOwl.BetterListView.Samples.VB.icon-column.png"
	''' <summary>
	''' The group icon resource path.
	''' </summary>
	Private Const PathImageGroup As String = "ComponentOwl.BetterListView.Samples.VB.icon-group.png"
	''' <summary>
	''' The item icon resource path.
	''' </summary>
	Private Const PathImageItem As String = "ComponentOwl.BetterListView.Samples.VB.icon-item.png"
	#End Region

	#Region "Construction"
	''' <summary>
	''' Creates a new instance of <see cref="ContentAlignmentSampleControl"/>.
	''' </summary>
	Public Sub New()
		' Each resource name must match an embedded resource of this assembly exactly; if one is
		' not found the stream is Nothing and creating the image fails, so the constructor cannot
		' complete.
		Dim assembly As Assembly = Assembly.GetExecutingAssembly()
		Dim imageColumn As Image = Image.FromStream(assembly.GetManifestResourceStream(PathImageColumn))
		Dim imageGroup As Image = Image.FromStream(assembly.GetManifestResourceStream(PathImageGroup))
		Dim imageItem As Image = Image.FromStream(assembly.GetManifestResourceStream(PathImageItem))

		Dim listView As New BetterListView()
		listView.BeginUpdate()
		' The first three headers differ only in vertical text alignment (top, middle, bottom),
		' and the third also places its image on the left. The fourth has no text, so its image is
		' set to fill the header.
		listView.Columns.AddRange( _
			New BetterListViewColumnHeader() _
			{ _
			 New BetterListViewColumnHeader() With { _
				.AlignVertical = TextAlignmentVertical.Top, _
				.Image = imageColumn, _
				.Text = "Top", _
				.Width = 144 _
			 }, _
			 New BetterListViewColumnHeader() With { _
				.AlignVertical = TextAlignmentVertical.Middle, _
				.Image = imageColumn, _
				.Text = "Middle", _
				.Width = 144 _
			 }, _
			 New BetterListViewColumnHeader() With { _
				.AlignHorizontalImage = BetterListViewImageAlignmentHorizontal.Left, _
				.AlignVertical = TextAlignmentVertical.Bottom, _
				.Image = imageColumn, _
				.Text = "Bottom", _
				.Width = 144 _
			 }, _
			 New BetterListViewColumnHeader() With { _
				.AlignHorizontalImage = BetterListViewImageAlignmentHorizontal.Fill, _
				.AlignVertical = TextAlignmentVertical.Bottom, _
				.Image = imageColumn, _
				.Width = 64 _
			 } _
			} _
		)
		' The items below refer to Groups(0) and Groups(1); the first group pins its image to the
		' left and the second centres its header text.
		listView.Groups.AddRange( _
			New BetterListViewGroup() _
			{ _
			 New BetterListViewGroup() With { _
				.Header = "Image alignment", _
				.HeaderAlignmentHorizontalImage = BetterListViewImageAlignmentHorizontal.Left, _
				.Image = imageGroup _
			 }, _
			 New BetterListViewGroup() With { _
				.Header = "Text alignment", _
				.HeaderAlignmentHorizontal = TextAlignmentHorizontal.Center, _
				.Image = imageGroup _
			 } _
			} _
		)
		' This item shows its text in the first column and an image-only sub-item in the second
		' column, stretched with Fill alignment.
		Dim centered As New BetterListViewItem() With { _
			.Group = listView.Groups(0), _
			.Text = "Centered" _
		}
		centered.SubItems.Add( _
			New BetterListViewSubItem() With { _
				.AlignHorizontalImage = BetterListViewImageAlignmentHorizontal.Fill, _
				.Image = imageItem _
			} _
		)
		' The first three items, in the image group, vary where the image sits relative to the
		' text. The last three, in the text group, pair horizontal and vertical text alignment
		' from top-left to bottom-right.
		listView.Items.AddRange( _
			New BetterListViewItem() _
			{ _
			 centered, _
			 New BetterListViewItem("Image before text") With { _
				.Group = listView.Groups(0), _
				.Image = imageItem _
			 }, _
			 New BetterListViewItem("Image after text") With { _
				.AlignHorizontalImage = BetterListViewImageAlignmentHorizontal.Right, _
				.AlignVerticalImage = BetterListViewImageAlignmentVertical.Middle, _
				.Group = listView.Groups(0), _
				.Image = imageItem _
			 }, _
			 New BetterListViewItem("Top left") With { _
				.AlignHorizontal = TextAlignmentHorizontal.Left, _
				.AlignVertical = TextAlignmentVertical.Top, _
				.Group = listView.Groups(1), _
				.Image = imageItem _
			 }, _
			 New BetterListViewItem("Middle center") With { _
				.AlignHorizontal = TextAlignmentHorizontal.Center, _
				.AlignVertical = TextAlignmentVertical.Middle, _
				.Group = listView.Groups(1), _
				.Image = imageItem _
			 }, _
			 New BetterListViewItem("Bottom Right") With { _
				.AlignHorizontal = TextAlignmentHorizontal.Right, _
				.AlignVertical = TextAlignmentVertical.Bottom, _
				.Group = listView.Groups(1), _
				.Image = imageItem _
			 } _
			} _
		)
		listView.FullRowSelect = False
		' Turns on group display so that the two groups and their headers are shown.
		listView.ShowGroups = True
		listView.EndUpdate()

		' Passes Nothing for the other two arguments, so only the list view is supplied.
		Me.SetControls(listView, Nothing, Nothing)
	End Sub
	#End Region
End Class
