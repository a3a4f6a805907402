Partial Class InsertionMarkOptionsControl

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
		Me.label1 = New System.Windows.Forms.Label()
		Me.comboBoxView = New System.Windows.Forms.ComboBox()
		Me.comboBoxInsertionMarkPlacement = New System.Windows.Forms.ComboBox()
		Me.label2 = New System.Windows.Forms.Label()
		Me.checkBoxCustomColor = New System.Windows.Forms.CheckBox()
		Me.checkBoxEnabled = New System.Windows.Forms.CheckBox()
		Me.label3 = New System.Windows.Forms.Label()
		Me.trackBarInsertionMarkOffset = New System.Windows.Forms.TrackBar()
		CType(Me.trackBarInsertionMarkOffset, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'label1
		'
		Me.label1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.label1.Location = New System.Drawing.Point(0, 0)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(208, 23)
		Me.label1.TabIndex = 0
		Me.label1.Text = "View:"
		'
		'comboBoxView
		'
		Me.comboBoxView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.comboBoxView.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.comboBoxView.FormattingEnabled = True
		Me.comboBoxView.Location = New System.Drawing.Point(0, 24)
		Me.comboBoxView.Name = "comboBoxView"
		Me.comboBoxView.Size = New System.Drawing.Size(208, 21)
		Me.comboBoxView.TabIndex = 1
		'
		'comboBoxInsertionMarkPlacement
		'
		Me.comboBoxInsertionMarkPlacement.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.comboBoxInsertionMarkPlacement.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.comboBoxInsertionMarkPlacement.FormattingEnabled = True
		Me.comboBoxInsertionMarkPlacement.Items.AddRange(New Object() {"inside group", "after first item", "inside first item", "before first child", "after last child (level 1)", "after last child (level 0)"})
		Me.comboBoxInsertionMarkPlacement.Location = New System.Drawing.Point(0, 88)
		Me.comboBoxInsertionMarkPlacement.Name = "comboBoxInsertionMarkPlacement"
		Me.comboBoxInsertionMarkPlacement.Size = New System.Drawing.Size(208, 21)
		Me.comboBoxInsertionMarkPlacement.TabIndex = 3
		'
		'label2
		'
		Me.label2.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.label2.Location = New System.Drawing.Point(0, 64)
		Me.label2.Name = "label2"
		Me.label2.Size = New System.Drawing.Size(208, 23)
		Me.label2.TabIndex = 2
		Me.label2.Text = "Insertion mark placement:"
		'
		'checkBoxCustomColor
		'
		Me.checkBoxCustomColor.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.checkBoxCustomColor.Location = New System.Drawing.Point(0, 128)
		Me.checkBoxCustomColor.Name = "checkBoxCustomColor"
		Me.checkBoxCustomColor.Size = New System.Drawing.Size(208, 24)
		Me.checkBoxCustomColor.TabIndex = 4
		Me.checkBoxCustomColor.Text = "Custom color"
		Me.checkBoxCustomColor.UseVisualStyleBackColor = True
		'
		'checkBoxEnabled
		'
		Me.checkBoxEnabled.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.checkBoxEnabled.Location = New System.Drawing.Point(0, 160)
		Me.checkBoxEnabled.Name = "checkBoxEnabled"
		Me.checkBoxEnabled.Size = New System.Drawing.Size(208, 24)
		Me.checkBoxEnabled.TabIndex = 5
		Me.checkBoxEnabled.Text = "Enabled"
		Me.checkBoxEnabled.UseVisualStyleBackColor = True
		'
		'label3
		'
		Me.label3.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.label3.Location = New System.Drawing.Point(0, 200)
		Me.label3.Name = "label3"
		Me.label3.Size = New System.Drawing.Size(208, 23)
		Me.label3.TabIndex = 6
		Me.label3.Text = "Custom offset:"
		'
		'trackBarInsertionMarkOffset
		'
		Me.trackBarInsertionMarkOffset.Location = New System.Drawing.Point(0, 224)
		Me.trackBarInsertionMarkOffset.Maximum = 64
		Me.trackBarInsertionMarkOffset.Name = "trackBarInsertionMarkOffset"
		Me.trackBarInsertionMarkOffset.Size = New System.Drawing.Size(208, 45)
		Me.trackBarInsertionMarkOffset.TabIndex = 7
		Me.trackBarInsertionMarkOffset.TickFrequency = 8
		Me.trackBarInsertionMarkOffset.TickStyle = System.Windows.Forms.TickStyle.Both
		'
		'InsertionMarkOptionsControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.Controls.Add(Me.trackBarInsertionMarkOffset)
		Me.Controls.Add(Me.label3)
		Me.Controls.Add(Me.checkBoxEnabled)
		Me.Controls.Add(Me.checkBoxCustomColor)
		Me.Controls.Add(Me.comboBoxInsertionMarkPlacement)
		Me.Controls.Add(Me.label2)
		Me.Controls.Add(Me.comboBoxView)
		Me.Controls.Add(Me.label1)
		Me.Name = "InsertionMarkOptionsControl"
		Me.Size = New System.Drawing.Size(208, 272)
		CType(Me.trackBarInsertionMarkOffset, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub

	Private label1 As System.Windows.Forms.Label
	Private WithEvents comboBoxView As System.Windows.Forms.ComboBox
	Private WithEvents comboBoxInsertionMarkPlacement As System.Windows.Forms.ComboBox
	Private label2 As System.Windows.Forms.Label
	Private WithEvents checkBoxCustomColor As System.Windows.Forms.CheckBox
	Private WithEvents checkBoxEnabled As System.Windows.Forms.CheckBox
	Private label3 As System.Windows.Forms.Label
	Private WithEvents trackBarInsertionMarkOffset As System.Windows.Forms.TrackBar
End Class
