Partial Class SortSampleContentControl
   Inherits System.Windows.Forms.UserControl

   <System.Diagnostics.DebuggerNonUserCode()> _
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         If Not (Me.components Is Nothing) Then
            Me.components.Dispose()
         End If
      End If
      MyBase.Dispose(disposing)
   End Sub

   ' Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer = Nothing

   Private listView As BetterListView

   <System.Diagnostics.DebuggerStepThrough()> _
   Private Sub InitializeComponent()
      Me.listView = New ComponentOwl.BetterListView.BetterListView
      Me.buttonUnsort = New System.Windows.Forms.Button
      Me.label1 = New System.Windows.Forms.Label
      CType(Me.listView, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'listView
      '
      Me.listView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.listView.Location = New System.Drawing.Point(0, 0)
      Me.listView.Name = "listView"
      Me.listView.Size = New System.Drawing.Size(520, 256)
      Me.listView.TabIndex = 0
      '
      'buttonUnsort
      '
      Me.buttonUnsort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
      Me.buttonUnsort.FlatStyle = System.Windows.Forms.FlatStyle.System
      Me.buttonUnsort.Location = New System.Drawing.Point(0, 264)
      Me.buttonUnsort.Name = "buttonUnsort"
      Me.buttonUnsort.Size = New System.Drawing.Size(128, 40)
      Me.buttonUnsort.TabIndex = 1
      Me.buttonUnsort.Text = "Unsort"
      Me.buttonUnsort.UseVisualStyleBackColor = True
      AddHandler Me.buttonUnsort.Click, New System.EventHandler(AddressOf Me.ButtonUnsortOnClick)
      '
      'label1
      '
      Me.label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
      Me.label1.Location = New System.Drawing.Point(136, 264)
      Me.label1.Name = "label1"
      Me.label1.Size = New System.Drawing.Size(384, 40)
      Me.label1.TabIndex = 2
      Me.label1.Text = "Shift+Click to any column to enable multi-column sorting"
      Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'SortSampleContentControl
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
      Me.Controls.Add(Me.label1)
      Me.Controls.Add(Me.buttonUnsort)
      Me.Controls.Add(Me.listView)
      Me.Name = "SortSampleContentControl"
      Me.Size = New System.Drawing.Size(520, 304)
      CType(Me.listView, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)

   End Sub

   Private WithEvents buttonUnsort As System.Windows.Forms.Button
   Private label1 As System.Windows.Forms.Label

End Class
