<System.ComponentModel.ToolboxItem(False)>
Partial Friend NotInheritable Class DataBindContentControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    Private listView As BetterListView
    Private label1 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private dataGridView As System.Windows.Forms.DataGridView
    Private buttonAddListView As System.Windows.Forms.Button
    Private buttonRemoveListView As System.Windows.Forms.Button

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DataBindContentControl))
        Me.label1 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.dataGridView = New System.Windows.Forms.DataGridView()
        Me.buttonAddListView = New System.Windows.Forms.Button()
        Me.buttonRemoveListView = New System.Windows.Forms.Button()
        Me.listView = New ComponentOwl.BetterListView.BetterListView()
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.listView, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'label1
        Me.label1.Location = New System.Drawing.Point(0, 0)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(448, 23)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Bound Better ListView"
        'label2
        Me.label2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.label2.Location = New System.Drawing.Point(0, 296)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(512, 23)
        Me.label2.TabIndex = 2
        Me.label2.Text = "Bound DataGridView"
        'dataGridView
        Me.dataGridView.AllowUserToAddRows = False
        Me.dataGridView.AllowUserToDeleteRows = False
        Me.dataGridView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dataGridView.Location = New System.Drawing.Point(0, 328)
        Me.dataGridView.Name = "dataGridView"
        Me.dataGridView.Size = New System.Drawing.Size(512, 240)
        Me.dataGridView.TabIndex = 3
        AddHandler Me.dataGridView.CellEndEdit, New System.Windows.Forms.DataGridViewCellEventHandler(AddressOf Me.DataGridViewOnCellEndEdit)
        'buttonAddListView
        Me.buttonAddListView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAddListView.Image = CType(resources.GetObject("buttonAddListView.Image"), System.Drawing.Image)
        Me.buttonAddListView.Location = New System.Drawing.Point(456, 0)
        Me.buttonAddListView.Name = "buttonAddListView"
        Me.buttonAddListView.Size = New System.Drawing.Size(24, 24)
        Me.buttonAddListView.TabIndex = 4
        Me.buttonAddListView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonAddListView.UseVisualStyleBackColor = True
        AddHandler Me.buttonAddListView.Click, New System.EventHandler(AddressOf Me.ButtonAddListViewOnClick)
        'buttonRemoveListView
        Me.buttonRemoveListView.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonRemoveListView.Image = CType(resources.GetObject("buttonRemoveListView.Image"), System.Drawing.Image)
        Me.buttonRemoveListView.Location = New System.Drawing.Point(488, 0)
        Me.buttonRemoveListView.Name = "buttonRemoveListView"
        Me.buttonRemoveListView.Size = New System.Drawing.Size(24, 24)
        Me.buttonRemoveListView.TabIndex = 6
        Me.buttonRemoveListView.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonRemoveListView.UseVisualStyleBackColor = True
        AddHandler Me.buttonRemoveListView.Click, New System.EventHandler(AddressOf Me.ButtonRemoveListViewOnClick)
        'listView
        Me.listView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listView.Location = New System.Drawing.Point(0, 32)
        Me.listView.Name = "listView"
        Me.listView.Size = New System.Drawing.Size(512, 248)
        Me.listView.TabIndex = 1
        'DataBindContentControl
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.buttonRemoveListView)
        Me.Controls.Add(Me.buttonAddListView)
        Me.Controls.Add(Me.dataGridView)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.listView)
        Me.Name = "DataBindContentControl"
        Me.Size = New System.Drawing.Size(512, 568)
        CType(Me.dataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.listView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
