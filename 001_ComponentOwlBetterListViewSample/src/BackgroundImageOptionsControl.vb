' Keeps a BetterListView's background image alignment, layout and opacity in step with nine
' alignment radio buttons, a layout combo box and an opacity track bar. The constructor that takes
' the list view fills the combo with the ImageLayout names and pushes the defaults into the
' inputs. It then applies them once and only afterwards attaches the handlers. From then on, every
' user change calls UpdateView, which reads all three values back from the inputs and writes them
' to the list view in one batch. The parameterless constructor only builds the designer layout and
' attaches no handlers.
Imports System.ComponentModel
''' <summary>
''' Control that allows user set separate options related to BackgroundImage.
''' </summary>
<ToolboxItem(False)> _
Partial Friend NotInheritable Class BackgroundImageOptionsControl

#Region "Fields"
    ''' <summary>
    ''' Applied by the list-view constructor through CurrentBackgroundImageAlignment, so BottomRight
    ''' ends up checking radioButtonAlignmentBottomRight.
    ''' </summary>
    Private DefaultBackgroundImageAlignment As ContentAlignment = ContentAlignment.BottomRight

    Private DefaultBackgroundImageLayout As ImageLayout = ImageLayout.None

    ''' <summary>
    ''' Written straight into trackBarOpacity.Value, so the track bar's range must include 64.
    ''' </summary>
    Private DefaultBackgroundImageOpacity As Byte = 64

    ''' <summary>
    ''' Assigned only by the constructor that takes a list view; UpdateView writes every option to
    ''' it.
    ''' </summary>
    Private ReadOnly listView As BetterListView
#End Region

#Region "Properties"
    ''' <summary>
    '''  Getter and setter allows to get or set current BackgroundImageAlignment directly.
    ''' </summary>
    Private Property CurrentBackgroundImageAlignment() As ContentAlignment
        Get
            ' The TopLeft button is never tested here: when none of the other eight is checked,
            ' including when no button is checked at all, the getter falls through to TopLeft.
            If radioButtonAlignmentTopCenter.Checked Then
                Return ContentAlignment.TopCenter
            ElseIf radioButtonAlignmentTopRight.Checked Then
                Return ContentAlignment.TopRight
            ElseIf radioButtonAlignmentMiddleLeft.Checked Then
                Return ContentAlignment.MiddleLeft
            ElseIf radioButtonAlignmentMiddleCenter.Checked Then
                Return ContentAlignment.MiddleCenter
            ElseIf radioButtonAlignmentMiddleRight.Checked Then
                Return ContentAlignment.MiddleRight
            ElseIf radioButtonAlignmentBottomLeft.Checked Then
                Return ContentAlignment.BottomLeft
            ElseIf radioButtonAlignmentBottomCenter.Checked Then
                Return ContentAlignment.BottomCenter
            ElseIf radioButtonAlignmentBottomRight.Checked Then
                Return ContentAlignment.BottomRight
            End If

            Return ContentAlignment.TopLeft
        End Get
        Set(value As ContentAlignment)
            ' A value outside these nine cases leaves the radio buttons as they are.
            Select Case value
                Case ContentAlignment.TopLeft
                    radioButtonAlignmentTopLeft.Checked = True
                Case ContentAlignment.TopCenter
                    radioButtonAlignmentTopCenter.Checked = True
                Case ContentAlignment.TopRight
                    radioButtonAlignmentTopRight.Checked = True
                Case ContentAlignment.MiddleLeft
                    radioButtonAlignmentMiddleLeft.Checked = True
                Case ContentAlignment.MiddleCenter
                    radioButtonAlignmentMiddleCenter.Checked = True
                Case ContentAlignment.MiddleRight
                    radioButtonAlignmentMiddleRight.Checked = True
                Case ContentAlignment.BottomLeft
                    radioButtonAlignmentBottomLeft.Checked = True
                Case ContentAlignment.BottomCenter
                    radioButtonAlignmentBottomCenter.Checked = True
                Case ContentAlignment.BottomRight
                    radioButtonAlignmentBottomRight.Checked = True
            End Select
        End Set
    End Property

    ''' <summary>
    '''  Getter and setter allows to get or set current BackgroundImageLayout directly.
    ''' </summary>
    Private Property CurrentBackgroundImageLayout() As ImageLayout
        Get
            ' Works only while the combo items are the ImageLayout names in enum value order, as
            ' the constructor adds them, so index 2 casts back to ImageLayout.Center.
            Return CType(comboBoxLayout.SelectedIndex, ImageLayout)
        End Get
        Set(value As ImageLayout)
            comboBoxLayout.SelectedIndex = CInt(value)
        End Set
    End Property

    ''' <summary>
    '''  Getter and setter allows to get or set current BackgroundImageOpacity directly.
    ''' </summary>
    Private Property CurrentBackgroundImageOpacity() As Byte
        Get
            ' CByte throws an OverflowException for values outside 0 to 255, so the track bar's
            ' range must stay within a Byte.
            Return CByte(trackBarOpacity.Value)
        End Get
        Set(value As Byte)
            trackBarOpacity.Value = CInt(value)
        End Set
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    '''  Creates new instance of the control.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(listView As BetterListView)
        InitializeComponent()

        Me.listView = listView

        ' Suppresses redrawing of the combo while the enum names are added one by one.
        comboBoxLayout.BeginUpdate()
        For Each name As String In [Enum].GetNames(GetType(ImageLayout))
            comboBoxLayout.Items.Add(name)
        Next
        comboBoxLayout.EndUpdate()

        ' This has to run after the combo is filled, because setting SelectedIndex to 0 (None)
        ' needs an item at that index.
        CurrentBackgroundImageAlignment = DefaultBackgroundImageAlignment
        CurrentBackgroundImageLayout = DefaultBackgroundImageLayout
        CurrentBackgroundImageOpacity = DefaultBackgroundImageOpacity

        ' The handlers are not attached yet, so the property sets above caused no updates; this
        ' call pushes the defaults to the list view once.
        UpdateView()

        ' Click is handled instead of CheckedChanged, so one user click gives one update rather
        ' than one for the unchecked button and one for the checked one.
        AddHandler radioButtonAlignmentTopLeft.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentTopCenter.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentTopRight.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentMiddleLeft.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentMiddleCenter.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentMiddleRight.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentBottomLeft.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentBottomCenter.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler radioButtonAlignmentBottomRight.Click, New EventHandler(AddressOf RadioButtonAlignmentOnClick)
        AddHandler comboBoxLayout.SelectedIndexChanged, New EventHandler(AddressOf ComboBoxLayoutOnSelectedIndexChanged)
        AddHandler trackBarOpacity.ValueChanged, New EventHandler(AddressOf TrackBarOpacityOnValueChanged)
    End Sub
#End Region

#Region "View"
    ''' <summary>
    '''  Handles click on any RadioButton.
    ''' </summary>
    Private Sub RadioButtonAlignmentOnClick(sender As Object, eventArgs As EventArgs)
        ' The sender is ignored because UpdateView rereads all three options from the inputs.
        UpdateView()
    End Sub

    Private Sub ComboBoxLayoutOnSelectedIndexChanged(sender As Object, eventArgs As EventArgs)
        UpdateView()
    End Sub

    Private Sub TrackBarOpacityOnValueChanged(sender As Object, eventArgs As EventArgs)
        UpdateView()
    End Sub

    ''' <summary>
    '''  Updates BackgroundImage options in BetterListView control.
    ''' </summary>
    Private Sub UpdateView()
        ' Batching the three assignments means the list view reflects the new options together
        ' instead of after each one.
        listView.BeginUpdate()
        listView.BackgroundImageAlignment = CurrentBackgroundImageAlignment
        listView.BackgroundImageLayout = CurrentBackgroundImageLayout
        listView.BackgroundImageOpacity = CurrentBackgroundImageOpacity
        listView.EndUpdate()
    End Sub
#End Region
End Class
