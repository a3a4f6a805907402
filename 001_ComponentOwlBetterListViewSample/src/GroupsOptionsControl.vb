' Keeps a BetterListView's group settings in step with a panel of check boxes, radio buttons and a
' view combo box. The constructor fills the combo box with the view names and writes the default
' constants into the controls through the Current* properties. While it does so, isUpdating makes
' the event handlers return early, and then it calls UpdateView once. After that, every handler
' calls UpdateView, which reads all controls back through the same properties and applies the
' whole set to the list view in one BeginUpdate/EndUpdate batch. The controls are therefore the
' only record of the chosen options.
Imports System.ComponentModel

<System.ComponentModel.ToolboxItem(False)> _
Friend NotInheritable Class GroupsOptionsControl

    Private Const DefaultShowGroups As Boolean = True
    Private Const DefaultShowEmptyGroups As Boolean = False
    Private Const DefaultShowExpandButtons As Boolean = True
    Private Const DefaultShowDefaultGroupHeader As Boolean = True
    Private Const DefaultGroupLayout As GroupLayout = GroupLayout.Vertical
    Private Const DefaultView As BetterListViewView = BetterListViewView.LargeIcon
    ''' <summary>
    ''' Combines the keyboard select-and-focus flag with every mouse and highlight flag. Applied
    ''' through CurrentGroupHeaderBehavior, it checks the keyboard selectable-focusable radio button
    ''' and all three mouse/highlight check boxes.
    ''' </summary>
    Private Const DefaultGroupHeaderBehavior As BetterListViewGroupHeaderBehavior = BetterListViewGroupHeaderBehavior.SelectableFocusableByKeyboard Or BetterListViewGroupHeaderBehavior.FocusableByMouse Or BetterListViewGroupHeaderBehavior.DisplayHighlight Or BetterListViewGroupHeaderBehavior.SelectableByMouse

    ''' <summary>
    ''' The list view that UpdateView writes to. The parameterless constructor leaves it Nothing, so
    ''' UpdateView must only run on an instance built with the other constructor.
    ''' </summary>
    Private ReadOnly listView As BetterListView
    ''' <summary>
    ''' True only while the constructor sets the defaults. It stops the CheckedChanged and
    ''' SelectedIndexChanged handlers from calling UpdateView once per control, so the list view
    ''' receives one consistent update at the end instead.
    ''' </summary>
    Private ReadOnly isUpdating As Boolean

    Private Property CurrentShowGroups As Boolean
        Get
            Return checkBoxShowGroups.Checked
        End Get
        Set
            checkBoxShowGroups.Checked = Value
        End Set
    End Property

    Private Property CurrentShowEmptyGroups As Boolean
        Get
            Return checkBoxShowEmptyGroups.Checked
        End Get
        Set
            checkBoxShowEmptyGroups.Checked = Value
        End Set
    End Property

    Private Property CurrentShowExpandButtons As Boolean
        Get
            Return checkBoxShowExpandButtons.Checked
        End Get
        Set
            checkBoxShowExpandButtons.Checked = Value
        End Set
    End Property

    Private Property CurrentShowDefaultGroupHeader As Boolean
        Get
            Return checkBoxShowDefaultGroupHeader.Checked
        End Get
        Set
            checkBoxShowDefaultGroupHeader.Checked = Value
        End Set
    End Property

    Private Property CurrentGroupLayout As GroupLayout
        Get
            ' The radio buttons are checked in order. If neither Vertical nor Horizontal is
            ' checked, the result is Custom, so the getter only ever returns these three values.
            If radioButtonGroupLayoutVertical.Checked Then
                Return GroupLayout.Vertical
            End If
            If radioButtonGroupLayoutHorizontal.Checked Then
                Return GroupLayout.Horizontal
            End If

            Return GroupLayout.Custom
        End Get
        Set
            If Value = GroupLayout.Vertical Then
                radioButtonGroupLayoutVertical.Checked = True
            ElseIf Value = GroupLayout.Horizontal Then
                radioButtonGroupLayoutHorizontal.Checked = True
            Else
                radioButtonGroupLayoutCustom.Checked = True
            End If
        End Set
    End Property

    Private Property CurrentView As BetterListViewView
        Get
            ' Treats the combo box position as the enum value, and the setter does the reverse.
            ' This holds only while each BetterListViewView value equals its position in the
            ' Enum.GetNames list filled in the constructor.
            Return CType(comboBoxView.SelectedIndex, BetterListViewView)
        End Get
        Set
            comboBoxView.SelectedIndex = Value
        End Set
    End Property

    Private Property CurrentGroupHeaderBehavior As BetterListViewGroupHeaderBehavior
        Get
            ' Starts with no flags. If the keyboard-inactive radio button is checked, neither
            ' keyboard flag is added, and only the checked mouse and highlight boxes contribute.
            Dim result As BetterListViewGroupHeaderBehavior = 0

            If radioButtonGroupHeaderBehaviorKeyboardFocusable.Checked Then
                result = result Or BetterListViewGroupHeaderBehavior.FocusableByKeyboard
            End If

            If radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.Checked Then
                result = result Or BetterListViewGroupHeaderBehavior.SelectableFocusableByKeyboard
            End If

            If checkBoxGroupHeaderBehaviorMouseFocusable.Checked Then
                result = result Or BetterListViewGroupHeaderBehavior.FocusableByMouse
            End If

            If checkBoxGroupHeaderBehaviorMouseSelectable.Checked Then
                result = result Or BetterListViewGroupHeaderBehavior.SelectableByMouse
            End If

            If checkBoxGroupHeaderBehaviorDisplayHighlight.Checked Then
                result = result Or BetterListViewGroupHeaderBehavior.DisplayHighlight
            End If

            Return result
        End Get
        Set
            ' The combined keyboard flag is tested first with a full-mask comparison, so a value
            ' that contains it selects its own radio button rather than the focusable-only one. A
            ' value with neither keyboard flag falls through to the inactive button.
            If (Value And BetterListViewGroupHeaderBehavior.SelectableFocusableByKeyboard) = BetterListViewGroupHeaderBehavior.SelectableFocusableByKeyboard Then
                radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.Checked = True
            ElseIf (Value And BetterListViewGroupHeaderBehavior.FocusableByKeyboard) = BetterListViewGroupHeaderBehavior.FocusableByKeyboard Then
                radioButtonGroupHeaderBehaviorKeyboardFocusable.Checked = True
            Else
                radioButtonGroupHeaderBehaviorKeyboardInactive.Checked = True
            End If

            ' Each check box is set from its own bit independently of the keyboard radio buttons.
            ' For example, a value of FocusableByMouse alone checks only the mouse-focusable box
            ' and selects keyboard-inactive.
            checkBoxGroupHeaderBehaviorMouseFocusable.Checked = (Value And BetterListViewGroupHeaderBehavior.FocusableByMouse) = BetterListViewGroupHeaderBehavior.FocusableByMouse
            checkBoxGroupHeaderBehaviorMouseSelectable.Checked = (Value And BetterListViewGroupHeaderBehavior.SelectableByMouse) = BetterListViewGroupHeaderBehavior.SelectableByMouse
            checkBoxGroupHeaderBehaviorDisplayHighlight.Checked = (Value And BetterListViewGroupHeaderBehavior.DisplayHighlight) = BetterListViewGroupHeaderBehavior.DisplayHighlight
        End Set
    End Property

    '
    ' Control initialization
    '  

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal listView As BetterListView)
        Me.listView = listView

        InitializeComponent()

        ' Set after InitializeComponent, because the handlers are attached there and the
        ' assignments below would otherwise trigger them.
        Me.isUpdating = True

        comboBoxView.BeginUpdate()
        ' One item is added per enum name, in the order GetNames returns them. CurrentView relies
        ' on that order to map indexes to enum values.
        For Each viewName As String In [Enum].GetNames(GetType(BetterListViewView))
            comboBoxView.Items.Add(viewName)
        Next
        comboBoxView.EndUpdate()
        Me.CurrentShowGroups = DefaultShowGroups
        Me.CurrentShowEmptyGroups = DefaultShowEmptyGroups
        Me.CurrentShowExpandButtons = DefaultShowExpandButtons
        Me.CurrentShowDefaultGroupHeader = DefaultShowDefaultGroupHeader
        Me.CurrentGroupLayout = DefaultGroupLayout
        Me.CurrentView = DefaultView
        Me.CurrentGroupHeaderBehavior = DefaultGroupHeaderBehavior

        Me.isUpdating = False

        ' Pushes the defaults to the list view once, after isUpdating is cleared.
        UpdateView()
    End Sub

    '
    ' Control logic
    '   

    Private Sub CheckBoxShowGroupsOnCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxShowGroups.CheckedChanged
        ' This guard repeats in every handler below. Each user change rebuilds all list view
        ' settings from the controls instead of applying only the changed one.
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub CheckBoxShowEmptyGroupsOnCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxShowEmptyGroups.CheckedChanged
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub CheckBoxShowExpandButtonsOnCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxShowExpandButtons.CheckedChanged
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub CheckBoxShowDefaultGroupHeaderCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxShowDefaultGroupHeader.CheckedChanged
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    ''' <summary>
    ''' Radio buttons use Click rather than CheckedChanged, because switching the selection raises
    ''' CheckedChanged on both the old and the new button. Click gives one UpdateView per user
    ''' action.
    ''' </summary>
    Private Sub RadioButtonGroupLayoutVerticalOnClick(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles radioButtonGroupLayoutVertical.Click
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub RadioButtonGroupLayoutHorizontalOnClick(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles radioButtonGroupLayoutHorizontal.Click
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub RadioButtonGroupLayoutCustomOnClick(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles radioButtonGroupLayoutCustom.Click
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub ComboBoxViewOnSelectedIndexChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles comboBoxView.SelectedIndexChanged
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub RadioButtonGroupHeaderBehaviorKeyboardInactiveClick(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles radioButtonGroupHeaderBehaviorKeyboardInactive.Click
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub RadioButtonGroupHeaderBehaviorKeyboardFocusableClick(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles radioButtonGroupHeaderBehaviorKeyboardFocusable.Click
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub RadioButtonGroupHeaderBehaviorKeyboardSelectableFocusableClick(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles radioButtonGroupHeaderBehaviorKeyboardSelectableFocusable.Click
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub CheckBoxGroupHeaderBehaviorMouseFocusableCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxGroupHeaderBehaviorMouseFocusable.CheckedChanged
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub CheckBoxGroupHeaderBehaviorMouseSelectableCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxGroupHeaderBehaviorMouseSelectable.CheckedChanged
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    Private Sub CheckBoxGroupHeaderBehaviorDisplayHighlightCheckedChanged(ByVal sender As Object, ByVal eventArgs As EventArgs) Handles checkBoxGroupHeaderBehaviorDisplayHighlight.CheckedChanged
        If Me.isUpdating Then
            Return
        End If

        UpdateView()
    End Sub

    '
    ' Control functionality
    '  

    Private Sub UpdateView()
        ' Every property is written inside one BeginUpdate/EndUpdate pair, so the list view
        ' refreshes once for the whole set.
        Me.listView.BeginUpdate()

        Me.listView.ShowGroups = CurrentShowGroups
        Me.listView.ShowEmptyGroups = CurrentShowEmptyGroups
        Me.listView.ShowGroupExpandButtons = CurrentShowExpandButtons
        Me.listView.ShowDefaultGroupHeader = CurrentShowDefaultGroupHeader

        Dim view As BetterListViewView
        ' Vertical and Horizontal layouts force the Details and List views. Only Custom uses the
        ' combo box selection. For example, choosing Horizontal sets List whatever the combo box
        ' shows.
        Select Case CurrentGroupLayout
            Case GroupLayout.Vertical
                view = BetterListViewView.Details
            Case GroupLayout.Horizontal
                view = BetterListViewView.List

            Case GroupLayout.Custom
                view = Me.CurrentView
            Case Else
                ' Throws if the layout is not one of the three values the CurrentGroupLayout
                ' getter returns.
                Throw New ApplicationException(String.Format("Unknown group layout: '{0}'.", CurrentGroupLayout))
        End Select

        Me.listView.View = view
        Me.listView.GroupHeaderBehavior = CurrentGroupHeaderBehavior

        Me.listView.EndUpdate()

        ' The empty-groups and expand-button options are disabled while groups are hidden, though
        ' their values are still written to the list view above.
        Me.checkBoxShowEmptyGroups.Enabled = CurrentShowGroups
        Me.checkBoxShowExpandButtons.Enabled = CurrentShowGroups

        ' The view combo box is enabled only for the Custom layout, the one case where UpdateView
        ' reads it.
        Me.comboBoxView.Enabled = (CurrentGroupLayout = GroupLayout.Custom)
    End Sub
End Class
