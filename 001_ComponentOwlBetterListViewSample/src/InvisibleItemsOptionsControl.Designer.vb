Partial Class InvisibleItemsOptionsControl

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
		Me.buttonReshow = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'buttonReshow
		'
		Me.buttonReshow.Location = New System.Drawing.Point(8, 8)
		Me.buttonReshow.Name = "buttonReshow"
		Me.buttonReshow.Size = New System.Drawing.Size(128, 48)
		Me.buttonReshow.TabIndex = 0
		Me.buttonReshow.Text = "Reshow all items"
		Me.buttonReshow.UseVisualStyleBackColor = True
		'
		'InvisibleItemsOptionsControl
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.Controls.Add(Me.buttonReshow)
		Me.Name = "InvisibleItemsOptionsControl"
		Me.Size = New System.Drawing.Size(144, 64)
		Me.ResumeLayout(False)
	End Sub

	Private WithEvents buttonReshow As System.Windows.Forms.Button
End Class
