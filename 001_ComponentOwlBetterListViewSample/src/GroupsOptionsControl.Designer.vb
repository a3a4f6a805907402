Partial Class GroupsOptionsControl
    Inherits System.Windows.Forms.UserControl

#Region "Controls and Form Decleration"

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me.comboBoxView = New System.Windows.Forms.ComboBox()
        Me.radioButtonGroupLayoutCustom = New System.Windows.Forms.RadioButton()
        Me.radioButtonGroupLayoutHorizontal = New System.Windows.Forms.RadioButton()
        Me.radioButtonGroupLayoutVertical = New System.Windows.Forms.RadioButton()
        Me.checkBoxShowGroups = New System.Windows.Forms.CheckBox()
        Me.checkBoxShowEmptyGroups = New System.Windows.Forms.CheckBox()
        Me.checkBoxShowExpandButtons = New System.Windows.Forms.CheckBox()
        Me.checkBoxShowDefaultGroupHeader = New System.Windows.Forms.CheckBox()
        Me.groupBox2 = New System.Windows.Forms.GroupBox()
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive = New System.Windows.Forms.RadioButton()
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable = New System.Windows.Forms.RadioButton()
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable = New System.Windows.Forms.RadioButton()
        Me.checkBoxGroupHeaderBehaviorMouseSelectable = New System.Windows.Forms.CheckBox()
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight = New System.Windows.Forms.CheckBox()
        Me.checkBoxGroupHeaderBehaviorMouseFocusable = New System.Windows.Forms.CheckBox()
        Me.groupBox1.SuspendLayout()
        Me.groupBox2.SuspendLayout()
        Me.SuspendLayout()
        ' 
        ' groupBox1
        ' 
        Me.groupBox1.Controls.Add(Me.comboBoxView)
        Me.groupBox1.Controls.Add(Me.radioButtonGroupLayoutCustom)
        Me.groupBox1.Controls.Add(Me.radioButtonGroupLayoutHorizontal)
        Me.groupBox1.Controls.Add(Me.radioButtonGroupLayoutVertical)
        Me.groupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox1.Location = New System.Drawing.Point(0, 136)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(264, 152)
        Me.groupBox1.TabIndex = 3
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Group layout"
        ' 
        ' comboBoxView
        ' 
        Me.comboBoxView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboBoxView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.comboBoxView.FormattingEnabled = True
        Me.comboBoxView.Location = New System.Drawing.Point(40, 120)
        Me.comboBoxView.Name = "comboBoxView"
        Me.comboBoxView.Size = New System.Drawing.Size(208, 21)
        Me.comboBoxView.TabIndex = 3
        ' 
        ' radioButtonGroupLayoutCustom
        ' 
        Me.radioButtonGroupLayoutCustom.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonGroupLayoutCustom.Location = New System.Drawing.Point(16, 88)
        Me.radioButtonGroupLayoutCustom.Name = "radioButtonGroupLayoutCustom"
        Me.radioButtonGroupLayoutCustom.Size = New System.Drawing.Size(232, 24)
        Me.radioButtonGroupLayoutCustom.TabIndex = 2
        Me.radioButtonGroupLayoutCustom.TabStop = True
        Me.radioButtonGroupLayoutCustom.Text = "Custom view:"
        Me.radioButtonGroupLayoutCustom.UseVisualStyleBackColor = True
        ' 
        ' radioButtonGroupLayoutHorizontal
        ' 
        Me.radioButtonGroupLayoutHorizontal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonGroupLayoutHorizontal.Location = New System.Drawing.Point(16, 56)
        Me.radioButtonGroupLayoutHorizontal.Name = "radioButtonGroupLayoutHorizontal"
        Me.radioButtonGroupLayoutHorizontal.Size = New System.Drawing.Size(232, 24)
        Me.radioButtonGroupLayoutHorizontal.TabIndex = 1
        Me.radioButtonGroupLayoutHorizontal.TabStop = True
        Me.radioButtonGroupLayoutHorizontal.Text = "Horizontal (List view)"
        Me.radioButtonGroupLayoutHorizontal.UseVisualStyleBackColor = True
        ' 
        ' radioButtonGroupLayoutVertical
        ' 
        Me.radioButtonGroupLayoutVertical.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonGroupLayoutVertical.Location = New System.Drawing.Point(16, 24)
        Me.radioButtonGroupLayoutVertical.Name = "radioButtonGroupLayoutVertical"
        Me.radioButtonGroupLayoutVertical.Size = New System.Drawing.Size(232, 24)
        Me.radioButtonGroupLayoutVertical.TabIndex = 0
        Me.radioButtonGroupLayoutVertical.TabStop = True
        Me.radioButtonGroupLayoutVertical.Text = "Vertical (Details view)"
        Me.radioButtonGroupLayoutVertical.UseVisualStyleBackColor = True
        ' 
        ' checkBoxShowGroups
        ' 
        Me.checkBoxShowGroups.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxShowGroups.Location = New System.Drawing.Point(0, 0)
        Me.checkBoxShowGroups.Name = "checkBoxShowGroups"
        Me.checkBoxShowGroups.Size = New System.Drawing.Size(264, 24)
        Me.checkBoxShowGroups.TabIndex = 0
        Me.checkBoxShowGroups.Text = "Show groups"
        Me.checkBoxShowGroups.UseVisualStyleBackColor = True
        ' 
        ' checkBoxShowEmptyGroups
        ' 
        Me.checkBoxShowEmptyGroups.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxShowEmptyGroups.Location = New System.Drawing.Point(24, 32)
        Me.checkBoxShowEmptyGroups.Name = "checkBoxShowEmptyGroups"
        Me.checkBoxShowEmptyGroups.Size = New System.Drawing.Size(240, 24)
        Me.checkBoxShowEmptyGroups.TabIndex = 1
        Me.checkBoxShowEmptyGroups.Text = "Show empty groups"
        Me.checkBoxShowEmptyGroups.UseVisualStyleBackColor = True
        ' 
        ' checkBoxShowExpandButtons
        ' 
        Me.checkBoxShowExpandButtons.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxShowExpandButtons.Location = New System.Drawing.Point(24, 64)
        Me.checkBoxShowExpandButtons.Name = "checkBoxShowExpandButtons"
        Me.checkBoxShowExpandButtons.Size = New System.Drawing.Size(240, 24)
        Me.checkBoxShowExpandButtons.TabIndex = 2
        Me.checkBoxShowExpandButtons.Text = "Show expand buttons"
        Me.checkBoxShowExpandButtons.UseVisualStyleBackColor = True
        ' 
        ' checkBoxShowDefaultGroupHeader
        ' 
        Me.checkBoxShowDefaultGroupHeader.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxShowDefaultGroupHeader.Location = New System.Drawing.Point(24, 96)
        Me.checkBoxShowDefaultGroupHeader.Name = "checkBoxShowDefaultGroupHeader"
        Me.checkBoxShowDefaultGroupHeader.Size = New System.Drawing.Size(240, 24)
        Me.checkBoxShowDefaultGroupHeader.TabIndex = 4
        Me.checkBoxShowDefaultGroupHeader.Text = "Show default group header"
        Me.checkBoxShowDefaultGroupHeader.UseVisualStyleBackColor = True
        ' 
        ' groupBox2
        ' 
        Me.groupBox2.Controls.Add(Me.radioButtonGroupHeaderBehaviorKeyboardInactive)
        Me.groupBox2.Controls.Add(Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable)
        Me.groupBox2.Controls.Add(Me.radioButtonGroupHeaderBehaviorKeyboardFocusable)
        Me.groupBox2.Controls.Add(Me.checkBoxGroupHeaderBehaviorMouseSelectable)
        Me.groupBox2.Controls.Add(Me.checkBoxGroupHeaderBehaviorDisplayHighlight)
        Me.groupBox2.Controls.Add(Me.checkBoxGroupHeaderBehaviorMouseFocusable)
        Me.groupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox2.Location = New System.Drawing.Point(0, 304)
        Me.groupBox2.Name = "groupBox2"
        Me.groupBox2.Size = New System.Drawing.Size(264, 184)
        Me.groupBox2.TabIndex = 5
        Me.groupBox2.TabStop = False
        Me.groupBox2.Text = "Group header behavior"
        ' 
        ' radioButtonGroupHeaderBehaviorKeyboardInactive
        ' 
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.Location = New System.Drawing.Point(16, 24)
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.Name = "radioButtonGroupHeaderBehaviorKeyboardInactive"
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.Size = New System.Drawing.Size(232, 24)
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.TabIndex = 7
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.TabStop = True
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.Text = "Inactive on keyboard"
        Me.radioButtonGroupHeaderBehaviorKeyboardInactive.UseVisualStyleBackColor = True
        ' 
        ' radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable
        ' 
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.Location = New System.Drawing.Point(16, 72)
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.Name = "radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable"
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.Size = New System.Drawing.Size(232, 24)
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.TabIndex = 6
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.TabStop = True
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.Text = "Selectable and focusable by keboard"
        Me.radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.UseVisualStyleBackColor = True
        ' 
        ' radioButtonGroupHeaderBehaviorKeyboardFocusable
        ' 
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.Location = New System.Drawing.Point(16, 48)
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.Name = "radioButtonGroupHeaderBehaviorKeyboardFocusable"
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.Size = New System.Drawing.Size(232, 24)
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.TabIndex = 5
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.TabStop = True
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.Text = "Focusable by keyboard"
        Me.radioButtonGroupHeaderBehaviorKeyboardFocusable.UseVisualStyleBackColor = True
        ' 
        ' checkBoxGroupHeaderBehaviorMouseSelectable
        ' 
        Me.checkBoxGroupHeaderBehaviorMouseSelectable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxGroupHeaderBehaviorMouseSelectable.Location = New System.Drawing.Point(16, 128)
        Me.checkBoxGroupHeaderBehaviorMouseSelectable.Name = "checkBoxGroupHeaderBehaviorMouseSelectable"
        Me.checkBoxGroupHeaderBehaviorMouseSelectable.Size = New System.Drawing.Size(240, 24)
        Me.checkBoxGroupHeaderBehaviorMouseSelectable.TabIndex = 4
        Me.checkBoxGroupHeaderBehaviorMouseSelectable.Text = "Selectable by mouse"
        Me.checkBoxGroupHeaderBehaviorMouseSelectable.UseVisualStyleBackColor = True
        ' 
        ' checkBoxGroupHeaderBehaviorDisplayHighlight
        ' 
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight.Location = New System.Drawing.Point(16, 152)
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight.Name = "checkBoxGroupHeaderBehaviorDisplayHighlight"
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight.Size = New System.Drawing.Size(240, 24)
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight.TabIndex = 3
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight.Text = "Display highlight"
        Me.checkBoxGroupHeaderBehaviorDisplayHighlight.UseVisualStyleBackColor = True
        ' 
        ' checkBoxGroupHeaderBehaviorMouseFocusable
        ' 
        Me.checkBoxGroupHeaderBehaviorMouseFocusable.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxGroupHeaderBehaviorMouseFocusable.Location = New System.Drawing.Point(16, 104)
        Me.checkBoxGroupHeaderBehaviorMouseFocusable.Name = "checkBoxGroupHeaderBehaviorMouseFocusable"
        Me.checkBoxGroupHeaderBehaviorMouseFocusable.Size = New System.Drawing.Size(240, 24)
        Me.checkBoxGroupHeaderBehaviorMouseFocusable.TabIndex = 2
        Me.checkBoxGroupHeaderBehaviorMouseFocusable.Text = "Focusable by mouse"
        Me.checkBoxGroupHeaderBehaviorMouseFocusable.UseVisualStyleBackColor = True
        ' 
        ' GroupsOptionsControl
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0F, 96.0F)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.Controls.Add(Me.groupBox2)
        Me.Controls.Add(Me.checkBoxShowDefaultGroupHeader)
        Me.Controls.Add(Me.checkBoxShowExpandButtons)
        Me.Controls.Add(Me.checkBoxShowEmptyGroups)
        Me.Controls.Add(Me.checkBoxShowGroups)
        Me.Controls.Add(Me.groupBox1)
        Me.Name = "GroupsOptionsControl"
        Me.Size = New System.Drawing.Size(264, 488)
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private groupBox1 As GroupBox
    Private WithEvents comboBoxView As ComboBox
    Private WithEvents radioButtonGroupLayoutCustom As RadioButton
    Private WithEvents radioButtonGroupLayoutHorizontal As RadioButton
    Private WithEvents radioButtonGroupLayoutVertical As RadioButton
    Private WithEvents checkBoxShowGroups As CheckBox
    Private WithEvents checkBoxShowEmptyGroups As CheckBox
    Private WithEvents checkBoxShowExpandButtons As CheckBox
    Private WithEvents checkBoxShowDefaultGroupHeader As CheckBox
    Private groupBox2 As GroupBox
    Private WithEvents checkBoxGroupHeaderBehaviorMouseSelectable As CheckBox
    Private WithEvents checkBoxGroupHeaderBehaviorDisplayHighlight As CheckBox
    Private WithEvents checkBoxGroupHeaderBehaviorMouseFocusable As CheckBox
    Private WithEvents radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable As RadioButton
    Private WithEvents radioButtonGroupHeaderBehaviorKeyboardFocusable As RadioButton
    Private WithEvents radioButtonGroupHeaderBehaviorKeyboardInactive As RadioButton

#End Region

End Class
