Imports System.Reflection

Namespace Global.ComponentOwl.Samples

	''' <summary>
	''' The sample browser: every class marked with <see cref="SampleControlAttribute" /> by category,
	''' and the chosen sample with its options panel.
	''' </summary>
	Partial Friend NotInheritable Class SampleBrowserForm
		Inherits Form

		Private m_currentSample As SampleControl

		Public Sub New()
			InitializeComponent()

			For Each category In FindSamples(Assembly.GetExecutingAssembly()).GroupBy(Function(sample) sample.Value.Category)
				' Samples without a category stand before the category nodes.
				Dim nodes As TreeNodeCollection = treeViewSamples.Nodes
				If category.Key <> String.Empty Then
					nodes = treeViewSamples.Nodes.Add(category.Key).Nodes
				End If
				For Each sample In category
					nodes.Add(New TreeNode(sample.Value.Title) With {
						.Tag = sample.Key,
						.ToolTipText = sample.Value.Description
					})
				Next
			Next
			treeViewSamples.ExpandAll()
			If treeViewSamples.Nodes.Count <> 0 Then
				treeViewSamples.SelectedNode = treeViewSamples.Nodes(0)
			End If
		End Sub

		''' <summary>
		''' The sample classes of an assembly, by category ("" first) and then by title.
		''' </summary>
		Public Shared Function FindSamples(assembly As Assembly) As List(Of KeyValuePair(Of Type, SampleControlAttribute))
			Return (From type In assembly.GetTypes()
			        Let attribute = type.GetCustomAttribute(Of SampleControlAttribute)()
			        Where attribute IsNot Nothing
			        Order By attribute.Category, attribute.Title
			        Select New KeyValuePair(Of Type, SampleControlAttribute)(type, attribute)).ToList()
		End Function

		Public ReadOnly Property CurrentSample As SampleControl
			Get
				Return m_currentSample
			End Get
		End Property

		''' <summary>
		''' Creates a sample and shows its content and its options panel; a sample that builds no
		''' controls shows its title and description only.
		''' </summary>
		Public Sub ShowSample(sampleType As Type)
			Dim attribute As SampleControlAttribute = sampleType.GetCustomAttribute(Of SampleControlAttribute)()
			labelTitle.Text = attribute.Title
			labelDescription.Text = attribute.Description

			If m_currentSample IsNot Nothing Then
				panelSample.Controls.Clear()
				panelOptions.Controls.Clear()
				m_currentSample.OptionsControl?.Dispose()
				m_currentSample.Dispose()
			End If

			m_currentSample = DirectCast(Activator.CreateInstance(sampleType), SampleControl)
			If m_currentSample.ContentControl IsNot Nothing Then
				If m_currentSample.IsResizable Then
					m_currentSample.Dock = DockStyle.Fill
				End If
				panelSample.Controls.Add(m_currentSample)
			End If
			panelOptions.Visible = m_currentSample.OptionsControl IsNot Nothing
			If m_currentSample.OptionsControl IsNot Nothing Then
				panelOptions.Controls.Add(m_currentSample.OptionsControl)
				panelOptions.Controls.Add(labelOptions)
				m_currentSample.OptionsControl.Location = New Point(0, labelOptions.Bottom)
			End If
		End Sub

		Private Sub TreeViewSamplesAfterSelect(sender As Object, eventArgs As TreeViewEventArgs) Handles treeViewSamples.AfterSelect
			Dim sampleType As Type = TryCast(eventArgs.Node.Tag, Type)
			If sampleType IsNot Nothing Then
				ShowSample(sampleType)
			End If
		End Sub

	End Class

End Namespace
