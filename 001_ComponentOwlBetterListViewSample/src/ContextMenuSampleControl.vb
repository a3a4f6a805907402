Imports System.ComponentModel
Imports System.Reflection
Imports ComponentOwl.Samples

''' <summary>
''' This control demonstrates how the <see cref="BetterListView"/> handles context menus.
''' </summary>
<SampleControl("Context Menus", "Main features", "How to display context menus on every part of the control.")> _
<ToolboxItem(False)> _
Friend NotInheritable Class ContextMenuSampleControl
	Inherits SampleControl
	#Region "Fields"
	''' <summary>
	''' Must match the embedded resource name exactly, including case, or loading the image
	''' below fails.
	''' </summary>
	Private Const PathIconCommon As String = "ComponentOwl.BetterListView.Samples.VB.contextmenusample-icon-common.png"
	#End Region

	#Region "Construction"
	''' <summary>
	''' Creates a new <see cref="ContextMenuSampleControl"/> instance.
	''' </summary>
	Public Sub New()
		MyBase.New(512, 256, False)

		Dim assembly As Assembly = Assembly.GetExecutingAssembly()
		' The stream stays open because the image needs it for its lifetime.
		Dim imageCommon As Image = Image.FromStream(assembly.GetManifestResourceStream(PathIconCommon))

		Dim listView As New BetterListView()
		listView.BeginUpdate()
		listView.Font = WinFormsUtils.CreateFont()
		listView.View = BetterListViewView.Details
		listView.Columns.Add("Column Header with Context Menu", 256)
		listView.Groups.Add("Group with Context Menu")
		listView.Items.Add("Item with Context Menu")
		' Needs the group added above to exist. Index 0 is the only group.
		listView.Items(0).Group = listView.Groups(0)
		listView.ShowGroups = True

		' This menu will be shared on every possible element: items, sub-items, column headers and groups
		Dim commonMenu As New ContextMenuStrip()
		' Both entries share one image and have no click handlers, so choosing them does
		' nothing.
		commonMenu.Items.Add("Common Menu 1", imageCommon)
		commonMenu.Items.Add("Common Menu 2", imageCommon)
		listView.ContextMenuStrip = commonMenu
		listView.EndUpdate()

		Me.SetControls(listView, Nothing, Nothing)
	End Sub
	#End Region
End Class
