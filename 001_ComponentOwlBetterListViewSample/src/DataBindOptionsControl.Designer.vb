Partial Friend NotInheritable Class DataBindOptionsControl
  Inherits System.Windows.Forms.UserControl

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing AndAlso components IsNot Nothing Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Private components As System.ComponentModel.IContainer = Nothing

  Private Sub InitializeComponent()
    Me.groupBox1 = New System.Windows.Forms.GroupBox()
    Me.radioButtonDataSourceDataView = New System.Windows.Forms.RadioButton()
    Me.radioButtonDataSourceArrayString = New System.Windows.Forms.RadioButton()
    Me.radioButtonDataSourceDataTable = New System.Windows.Forms.RadioButton()
    Me.radioButtonDataSourceListPerson = New System.Windows.Forms.RadioButton()
    Me.checkBoxOptionsBindPosition = New System.Windows.Forms.CheckBox()
    Me.groupBox2 = New System.Windows.Forms.GroupBox()
    Me.comboBoxOptionsColumnBindingMethod = New System.Windows.Forms.ComboBox()
    Me.label1 = New System.Windows.Forms.Label()
    Me.groupBox1.SuspendLayout()
    Me.groupBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'groupBox1
    '
    Me.groupBox1.Controls.Add(Me.radioButtonDataSourceDataView)
    Me.groupBox1.Controls.Add(Me.radioButtonDataSourceArrayString)
    Me.groupBox1.Controls.Add(Me.radioButtonDataSourceDataTable)
    Me.groupBox1.Controls.Add(Me.radioButtonDataSourceListPerson)
    Me.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.groupBox1.Location = New System.Drawing.Point(0, 0)
    Me.groupBox1.Name = "groupBox1"
    Me.groupBox1.Size = New System.Drawing.Size(256, 232)
    Me.groupBox1.TabIndex = 4
    Me.groupBox1.TabStop = False
    Me.groupBox1.Text = "Data source type"
    '
    'radioButtonDataSourceDataView
    '
    Me.radioButtonDataSourceDataView.Appearance = System.Windows.Forms.Appearance.Button
    Me.radioButtonDataSourceDataView.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.radioButtonDataSourceDataView.Location = New System.Drawing.Point(16, 176)
    Me.radioButtonDataSourceDataView.Name = "radioButtonDataSourceDataView"
    Me.radioButtonDataSourceDataView.Size = New System.Drawing.Size(224, 40)
    Me.radioButtonDataSourceDataView.TabIndex = 10
    Me.radioButtonDataSourceDataView.TabStop = True
    Me.radioButtonDataSourceDataView.Text = "DataView"
    Me.radioButtonDataSourceDataView.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.radioButtonDataSourceDataView.UseVisualStyleBackColor = True
    AddHandler Me.radioButtonDataSourceDataView.CheckedChanged, AddressOf Me.RadioButtonObjectOnCheckedChanged
    '
    'radioButtonDataSourceArrayString
    '
    Me.radioButtonDataSourceArrayString.Appearance = System.Windows.Forms.Appearance.Button
    Me.radioButtonDataSourceArrayString.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.radioButtonDataSourceArrayString.Location = New System.Drawing.Point(16, 32)
    Me.radioButtonDataSourceArrayString.Name = "radioButtonDataSourceArrayString"
    Me.radioButtonDataSourceArrayString.Size = New System.Drawing.Size(224, 40)
    Me.radioButtonDataSourceArrayString.TabIndex = 7
    Me.radioButtonDataSourceArrayString.TabStop = True
    Me.radioButtonDataSourceArrayString.Text = "String[]"
    Me.radioButtonDataSourceArrayString.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.radioButtonDataSourceArrayString.UseVisualStyleBackColor = True
    AddHandler Me.radioButtonDataSourceArrayString.CheckedChanged, AddressOf Me.RadioButtonObjectOnCheckedChanged
    '
    'radioButtonDataSourceDataTable
    '
    Me.radioButtonDataSourceDataTable.Appearance = System.Windows.Forms.Appearance.Button
    Me.radioButtonDataSourceDataTable.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.radioButtonDataSourceDataTable.Location = New System.Drawing.Point(16, 128)
    Me.radioButtonDataSourceDataTable.Name = "radioButtonDataSourceDataTable"
    Me.radioButtonDataSourceDataTable.Size = New System.Drawing.Size(224, 40)
    Me.radioButtonDataSourceDataTable.TabIndex = 9
    Me.radioButtonDataSourceDataTable.TabStop = True
    Me.radioButtonDataSourceDataTable.Text = "DataTable"
    Me.radioButtonDataSourceDataTable.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.radioButtonDataSourceDataTable.UseVisualStyleBackColor = True
    AddHandler Me.radioButtonDataSourceDataTable.CheckedChanged, AddressOf Me.RadioButtonObjectOnCheckedChanged
    '
    'radioButtonDataSourceListPerson
    '
    Me.radioButtonDataSourceListPerson.Appearance = System.Windows.Forms.Appearance.Button
    Me.radioButtonDataSourceListPerson.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.radioButtonDataSourceListPerson.Location = New System.Drawing.Point(16, 80)
    Me.radioButtonDataSourceListPerson.Name = "radioButtonDataSourceListPerson"
    Me.radioButtonDataSourceListPerson.Size = New System.Drawing.Size(224, 40)
    Me.radioButtonDataSourceListPerson.TabIndex = 8
    Me.radioButtonDataSourceListPerson.TabStop = True
    Me.radioButtonDataSourceListPerson.Text = "List<Person>"
    Me.radioButtonDataSourceListPerson.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.radioButtonDataSourceListPerson.UseVisualStyleBackColor = True
    AddHandler Me.radioButtonDataSourceListPerson.CheckedChanged, AddressOf Me.RadioButtonObjectOnCheckedChanged
    '
    'checkBoxOptionsBindPosition
    '
    Me.checkBoxOptionsBindPosition.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.checkBoxOptionsBindPosition.Location = New System.Drawing.Point(16, 104)
    Me.checkBoxOptionsBindPosition.Name = "checkBoxOptionsBindPosition"
    Me.checkBoxOptionsBindPosition.Size = New System.Drawing.Size(232, 24)
    Me.checkBoxOptionsBindPosition.TabIndex = 5
    Me.checkBoxOptionsBindPosition.Text = "Bind position"
    Me.checkBoxOptionsBindPosition.UseVisualStyleBackColor = True
    AddHandler Me.checkBoxOptionsBindPosition.CheckedChanged, AddressOf Me.CheckBoxOptionsOnCheckedChanged
    '
    'groupBox2
    '
    Me.groupBox2.Controls.Add(Me.comboBoxOptionsColumnBindingMethod)
    Me.groupBox2.Controls.Add(Me.label1)
    Me.groupBox2.Controls.Add(Me.checkBoxOptionsBindPosition)
    Me.groupBox2.Location = New System.Drawing.Point(0, 248)
    Me.groupBox2.Name = "groupBox2"
    Me.groupBox2.Size = New System.Drawing.Size(256, 144)
    Me.groupBox2.TabIndex = 8
    Me.groupBox2.TabStop = False
    Me.groupBox2.Text = "Data binding options"
    '
    'comboBoxOptionsColumnBindingMethod
    '
    Me.comboBoxOptionsColumnBindingMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.comboBoxOptionsColumnBindingMethod.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.comboBoxOptionsColumnBindingMethod.FormattingEnabled = True
    Me.comboBoxOptionsColumnBindingMethod.Items.AddRange(New Object() {"None", "Bind columns", "Custom"})
    Me.comboBoxOptionsColumnBindingMethod.Location = New System.Drawing.Point(16, 56)
    Me.comboBoxOptionsColumnBindingMethod.Name = "comboBoxOptionsColumnBindingMethod"
    Me.comboBoxOptionsColumnBindingMethod.Size = New System.Drawing.Size(232, 21)
    Me.comboBoxOptionsColumnBindingMethod.TabIndex = 8
    AddHandler Me.comboBoxOptionsColumnBindingMethod.SelectedIndexChanged, AddressOf Me.ComboBoxOptionsColumnBindingMethodOnSelectedIndexChanged
    '
    'label1
    '
    Me.label1.FlatStyle = System.Windows.Forms.FlatStyle.System
    Me.label1.Location = New System.Drawing.Point(16, 32)
    Me.label1.Name = "label1"
    Me.label1.Size = New System.Drawing.Size(232, 24)
    Me.label1.TabIndex = 7
    Me.label1.Text = "Column binding method:"
    '
    'DataBindOptionsControl
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0F, 96.0F)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.Controls.Add(Me.groupBox2)
    Me.Controls.Add(Me.groupBox1)
    Me.Name = "DataBindOptionsControl"
    Me.Size = New System.Drawing.Size(256, 392)
    Me.groupBox1.ResumeLayout(False)
    Me.groupBox2.ResumeLayout(False)
    Me.ResumeLayout(False)
  End Sub

  Private groupBox1 As System.Windows.Forms.GroupBox
  Private checkBoxOptionsBindPosition As System.Windows.Forms.CheckBox
  Private radioButtonDataSourceDataView As System.Windows.Forms.RadioButton
  Private radioButtonDataSourceArrayString As System.Windows.Forms.RadioButton
  Private radioButtonDataSourceDataTable As System.Windows.Forms.RadioButton
  Private radioButtonDataSourceListPerson As System.Windows.Forms.RadioButton
  Private groupBox2 As System.Windows.Forms.GroupBox
  Private comboBoxOptionsColumnBindingMethod As System.Windows.Forms.ComboBox
  Private label1 As System.Windows.Forms.Label
End Class
