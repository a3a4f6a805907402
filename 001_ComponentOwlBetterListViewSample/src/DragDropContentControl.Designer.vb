Partial Friend NotInheritable Class DragDropContentControl
	''' <summary>
	''' Required designer variable.
	''' </summary>
	Private components As System.ComponentModel.IContainer = Nothing

	''' <summary> 
	''' Clean up any resources being used.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso (Not components Is Nothing) Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	#Region "Component Designer generated code"

	''' <summary> 
	''' Required method for Designer support - do not modify 
	''' the contents of this method with the code editor.
	''' </summary>
	Private Sub InitializeComponent()
		Me.groupBox1 = New System.Windows.Forms.GroupBox()
		Me.label2 = New System.Windows.Forms.Label()
		Me.listViewCustom = New BetterListView()
		Me.label1 = New System.Windows.Forms.Label()
		Me.listViewPredefined = New BetterListView()
		Me.groupBox3 = New System.Windows.Forms.GroupBox()
		Me.label4 = New System.Windows.Forms.Label()
		Me.label3 = New System.Windows.Forms.Label()
		Me.panelDeleteItem = New System.Windows.Forms.Panel()
		Me.panelCreateItem = New System.Windows.Forms.Panel()
		Me.groupBox1.SuspendLayout()
		CType(Me.listViewCustom, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.listViewPredefined, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.groupBox3.SuspendLayout()
		Me.SuspendLayout()
		' 
		' groupBox1
		' 
		Me.groupBox1.Controls.Add(Me.label2)
		Me.groupBox1.Controls.Add(Me.listViewCustom)
		Me.groupBox1.Controls.Add(Me.label1)
		Me.groupBox1.Controls.Add(Me.listViewPredefined)
		Me.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.groupBox1.Location = New System.Drawing.Point(0, 0)
		Me.groupBox1.Name = "groupBox1"
		Me.groupBox1.Size = New System.Drawing.Size(552, 328)
		Me.groupBox1.TabIndex = 0
		Me.groupBox1.TabStop = False
		Me.groupBox1.Text = "Drag and Drop items between Better ListView controls"
		' 
		' label2
		' 
		Me.label2.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.label2.Location = New System.Drawing.Point(280, 32)
		Me.label2.Name = "label2"
		Me.label2.Size = New System.Drawing.Size(256, 24)
		Me.label2.TabIndex = 2
		Me.label2.Text = "ListView with customizable settings:"
		Me.label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
		' 
		' listViewCustom
		' 
		Me.listViewCustom.Location = New System.Drawing.Point(280, 56)
		Me.listViewCustom.Name = "listViewCustom"
		Me.listViewCustom.Size = New System.Drawing.Size(256, 256)
		Me.listViewCustom.TabIndex = 3
		' 
		' label1
		' 
		Me.label1.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.label1.Location = New System.Drawing.Point(16, 32)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(256, 24)
		Me.label1.TabIndex = 0
		Me.label1.Text = "ListView with predefined settings:"
		Me.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
		' 
		' listViewPredefined
		' 
		Me.listViewPredefined.Location = New System.Drawing.Point(16, 56)
		Me.listViewPredefined.Name = "listViewPredefined"
		Me.listViewPredefined.Size = New System.Drawing.Size(256, 256)
		Me.listViewPredefined.TabIndex = 1
		' 
		' groupBox3
		' 
		Me.groupBox3.Controls.Add(Me.label4)
		Me.groupBox3.Controls.Add(Me.label3)
		Me.groupBox3.Controls.Add(Me.panelDeleteItem)
		Me.groupBox3.Controls.Add(Me.panelCreateItem)
		Me.groupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.groupBox3.Location = New System.Drawing.Point(0, 344)
		Me.groupBox3.Name = "groupBox3"
		Me.groupBox3.Size = New System.Drawing.Size(552, 104)
		Me.groupBox3.TabIndex = 1
		Me.groupBox3.TabStop = False
		Me.groupBox3.Text = "Create/Delete Item"
		' 
		' label4
		' 
		Me.label4.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.label4.Location = New System.Drawing.Point(288, 32)
		Me.label4.Name = "label4"
		Me.label4.Size = New System.Drawing.Size(184, 48)
		Me.label4.TabIndex = 2
		Me.label4.Text = "Delete item by dropping it on the recycle bin icon:"
		Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		' 
		' label3
		' 
		Me.label3.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.label3.Location = New System.Drawing.Point(24, 32)
		Me.label3.Name = "label3"
		Me.label3.Size = New System.Drawing.Size(184, 48)
		Me.label3.TabIndex = 0
		Me.label3.Text = "Create item by dragging it from the star icon:"
		Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		' 
		' panelDeleteItem
		' 
		Me.panelDeleteItem.AllowDrop = True
		Me.panelDeleteItem.Location = New System.Drawing.Point(488, 32)
		Me.panelDeleteItem.Name = "panelDeleteItem"
		Me.panelDeleteItem.Size = New System.Drawing.Size(48, 48)
		Me.panelDeleteItem.TabIndex = 3
		' 
		' panelCreateItem
		' 
		Me.panelCreateItem.Location = New System.Drawing.Point(224, 32)
		Me.panelCreateItem.Name = "panelCreateItem"
		Me.panelCreateItem.Size = New System.Drawing.Size(48, 48)
		Me.panelCreateItem.TabIndex = 1
		' 
		' DragDropContentControl
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96F, 96F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.Controls.Add(Me.groupBox3)
		Me.Controls.Add(Me.groupBox1)
		Me.Name = "DragDropContentControl"
		Me.Size = New System.Drawing.Size(552, 448)
		Me.groupBox1.ResumeLayout(False)
		CType(Me.listViewCustom, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.listViewPredefined, System.ComponentModel.ISupportInitialize).EndInit()
		Me.groupBox3.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub

	#End Region

	Private groupBox1 As System.Windows.Forms.GroupBox
	Private label2 As System.Windows.Forms.Label
	Private listViewCustom As BetterListView
	Private label1 As System.Windows.Forms.Label
	Private listViewPredefined As BetterListView
	Private groupBox3 As System.Windows.Forms.GroupBox
	Private label4 As System.Windows.Forms.Label
	Private label3 As System.Windows.Forms.Label
	Private WithEvents panelDeleteItem As System.Windows.Forms.Panel
	Private WithEvents panelCreateItem As System.Windows.Forms.Panel
End Class
