Namespace Global.ComponentOwl.Samples

	Partial Class SampleBrowserForm

		<System.Diagnostics.DebuggerNonUserCode()> _
		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

		Private components As System.ComponentModel.IContainer

		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.treeViewSamples = New System.Windows.Forms.TreeView()
			Me.labelTitle = New System.Windows.Forms.Label()
			Me.labelDescription = New System.Windows.Forms.Label()
			Me.panelSample = New System.Windows.Forms.Panel()
			Me.panelOptions = New System.Windows.Forms.Panel()
			Me.labelOptions = New System.Windows.Forms.Label()
			Me.SuspendLayout()
			'
			'treeViewSamples
			'
			Me.treeViewSamples.Dock = System.Windows.Forms.DockStyle.Left
			Me.treeViewSamples.HideSelection = False
			Me.treeViewSamples.Name = "treeViewSamples"
			Me.treeViewSamples.ShowNodeToolTips = True
			Me.treeViewSamples.Size = New System.Drawing.Size(232, 760)
			Me.treeViewSamples.TabIndex = 0
			'
			'labelTitle
			'
			Me.labelTitle.Dock = System.Windows.Forms.DockStyle.Top
			Me.labelTitle.Font = New System.Drawing.Font(System.Drawing.SystemFonts.DefaultFont.FontFamily, 14.0!, System.Drawing.FontStyle.Bold)
			Me.labelTitle.Name = "labelTitle"
			Me.labelTitle.Padding = New System.Windows.Forms.Padding(8, 4, 0, 0)
			Me.labelTitle.Size = New System.Drawing.Size(900, 32)
			'
			'labelDescription
			'
			Me.labelDescription.Dock = System.Windows.Forms.DockStyle.Top
			Me.labelDescription.Name = "labelDescription"
			Me.labelDescription.Padding = New System.Windows.Forms.Padding(8, 0, 0, 0)
			Me.labelDescription.Size = New System.Drawing.Size(900, 32)
			'
			'panelSample
			'
			Me.panelSample.AutoScroll = True
			Me.panelSample.Dock = System.Windows.Forms.DockStyle.Fill
			Me.panelSample.Name = "panelSample"
			Me.panelSample.Padding = New System.Windows.Forms.Padding(8)
			Me.panelSample.TabIndex = 1
			'
			'panelOptions
			'
			Me.panelOptions.AutoScroll = True
			Me.panelOptions.Dock = System.Windows.Forms.DockStyle.Right
			Me.panelOptions.Name = "panelOptions"
			Me.panelOptions.Size = New System.Drawing.Size(296, 760)
			Me.panelOptions.TabIndex = 2
			'
			'labelOptions
			'
			Me.labelOptions.Font = New System.Drawing.Font(System.Drawing.SystemFonts.DefaultFont, System.Drawing.FontStyle.Bold)
			Me.labelOptions.Location = New System.Drawing.Point(0, 8)
			Me.labelOptions.Name = "labelOptions"
			Me.labelOptions.Size = New System.Drawing.Size(280, 20)
			Me.labelOptions.Text = "Options"
			'
			'SampleBrowserForm
			'
			Me.ClientSize = New System.Drawing.Size(1216, 760)
			Me.Controls.Add(Me.panelSample)
			Me.Controls.Add(Me.labelDescription)
			Me.Controls.Add(Me.labelTitle)
			Me.Controls.Add(Me.panelOptions)
			Me.Controls.Add(Me.treeViewSamples)
			Me.Name = "SampleBrowserForm"
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
			Me.Text = "Better ListView Samples"
			Me.ResumeLayout(False)
		End Sub

		Private WithEvents treeViewSamples As System.Windows.Forms.TreeView
		Private labelTitle As System.Windows.Forms.Label
		Private labelDescription As System.Windows.Forms.Label
		Private panelSample As System.Windows.Forms.Panel
		Private panelOptions As System.Windows.Forms.Panel
		Private labelOptions As System.Windows.Forms.Label
	End Class

End Namespace
