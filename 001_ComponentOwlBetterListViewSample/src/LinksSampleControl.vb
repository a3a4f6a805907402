' Builds the links sample. It loads a photo from the assembly's embedded resources and adds one
' blue LinkItem carrying that image, a caption and a Url to a LinkListView. A message box is shown
' whenever the view raises LinkClicked.
Imports System.Reflection
Imports ComponentOwl.Samples

<SampleControl("Links", "Main features", "How to make working links within items.", SampleOptions.None)> _
<System.ComponentModel.ToolboxItem(False)> _
Friend NotInheritable Class LinksSampleControl
	Inherits SampleControl

	Private Const PathPhoto1 As String = "ComponentOwl.BetterListView.Samples.VB.photo1.jpg"

	Private Const Spacing As Integer = 8


	Public Sub New()
		MyBase.New(480, 320, False)

		Dim executingAssembly As Assembly = Assembly.GetExecutingAssembly()
		' If the resource name does not match an embedded resource, GetManifestResourceStream
		' returns Nothing and the image cannot be loaded, so the constructor fails.
		Dim imagePhoto1 As Image = Image.FromStream(executingAssembly.GetManifestResourceStream(PathPhoto1))

		Dim listView As New LinkListView()
		listView.BeginUpdate()

		listView.Items.Add(New LinkItem() With {
			.AlignHorizontal = TextAlignmentHorizontal.Left,
			.ForeColor = Color.Blue,
			.Image = imagePhoto1,
			.Text = "Create profile...",
			.Url = "http://somewebsite.example/photo1"
		})

		listView.AutoSizeItemsInDetailsView = True

		AddHandler listView.LinkClicked, AddressOf LinkListView_LinkClicked

		listView.EndUpdate()

		SetControls(listView, Nothing, Nothing)
	End Sub

	Private Sub LinkListView_LinkClicked(sender As Object, e As EventArgs)
		MessageBox.Show("Link clicked.")
	End Sub

End Class
