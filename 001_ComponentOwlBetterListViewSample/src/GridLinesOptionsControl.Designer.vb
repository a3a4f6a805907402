<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GridLinesOptionsControl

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
		Me.checkBoxHorizontal = New System.Windows.Forms.CheckBox()
		Me.checkBoxVertical = New System.Windows.Forms.CheckBox()
		Me.SuspendLayout()
		'
		'checkBoxHorizontal
		'
		Me.checkBoxHorizontal.Checked = True
		Me.checkBoxHorizontal.Location = New System.Drawing.Point(8, 8)
		Me.checkBoxHorizontal.Name = "checkBoxHorizontal"
		Me.checkBoxHorizontal.Size = New System.Drawing.Size(200, 24)
		Me.checkBoxHorizontal.TabIndex = 0
		Me.checkBoxHorizontal.Text = "Show horizontal grid lines"
		'
		'checkBoxVertical
		'
		Me.checkBoxVertical.Checked = True
		Me.checkBoxVertical.Location = New System.Drawing.Point(8, 32)
		Me.checkBoxVertical.Name = "checkBoxVertical"
		Me.checkBoxVertical.Size = New System.Drawing.Size(200, 24)
		Me.checkBoxVertical.TabIndex = 1
		Me.checkBoxVertical.Text = "Show vertical grid lines"
		'
		'GridLinesOptionsControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.Controls.Add(Me.checkBoxHorizontal)
		Me.Controls.Add(Me.checkBoxVertical)
		Me.Name = "GridLinesOptionsControl"
		Me.Size = New System.Drawing.Size(216, 64)
		Me.ResumeLayout(False)
	End Sub

	Private WithEvents checkBoxHorizontal As System.Windows.Forms.CheckBox
	Private WithEvents checkBoxVertical As System.Windows.Forms.CheckBox
End Class
