Imports System.ComponentModel

Namespace Global.ComponentOwl.Samples

	''' <summary>
	''' Base of every sample: holds the sample's list, the control it shows and its options panel.
	''' </summary>
	<ToolboxItem(False)>
	Public Class SampleControl
		Inherits UserControl

#Region "Fields"

		Private m_listView As Global.ComponentOwl.BetterListView.BetterListView
		Private m_contentControl As Control
		Private m_optionsControl As Control

#End Region

#Region "Construction"

		''' <summary>
		''' A sample that fills the browser's sample area.
		''' </summary>
		Public Sub New()
			IsResizable = True
		End Sub

		''' <summary>
		''' A sample shown at the given size.
		''' </summary>
		Public Sub New(width As Integer, height As Integer, isResizable As Boolean)
			Me.IsResizable = isResizable
			Size = New Size(width, height)
		End Sub

#End Region

#Region "Properties"

		Public ReadOnly Property IsResizable As Boolean

		''' <summary>
		''' This sample's list, or Nothing for a sample described by its attribute only.
		''' </summary>
		Public ReadOnly Property ListView As Global.ComponentOwl.BetterListView.BetterListView
			Get
				Return m_listView
			End Get
		End Property

		''' <summary>
		''' What the browser shows: the content control, or the list when there is none.
		''' </summary>
		Public ReadOnly Property ContentControl As Control
			Get
				Return m_contentControl
			End Get
		End Property

		Public ReadOnly Property OptionsControl As Control
			Get
				Return m_optionsControl
			End Get
		End Property

#End Region

		Protected Sub SetControls(listView As Global.ComponentOwl.BetterListView.BetterListView, contentControl As Control, optionsControl As Control)
			m_listView = listView
			m_contentControl = If(contentControl, listView)
			m_optionsControl = optionsControl
			' Starting from the content's own size keeps its anchored children where its designer put them.
			If IsResizable Then
				Size = m_contentControl.Size
			End If
			m_contentControl.Dock = DockStyle.Fill
			Controls.Add(m_contentControl)
		End Sub

	End Class

End Namespace
