Imports System.ComponentModel

''' <summary>
''' This control manages column header reordering.
''' </summary>
<ToolboxItem(False)> _
Friend NotInheritable Class ColumnReorderOptionsControl
	Inherits UserControl
	#Region "Fields"
		#Region "Static"
	''' <summary>
	''' The default column reorder mode.
	''' </summary>
	Private Const DefaultColumnReorderMode As BetterListViewColumnReorderMode = BetterListViewColumnReorderMode.Sequenced
	''' <summary>
	''' The default value for the sorting option.
	''' </summary>
	Private Const DefaultMakeColumnsClickable As Boolean = True
	''' <summary>
	''' The default value for the resizing option.
	''' </summary>
	Private Const DefaultAllowColumnResize As Boolean = True
	''' <summary>
	''' The default value for the minimum width option.
	''' </summary>
	Private Const DefaultSetMinimumWidth As Boolean = False
	''' <summary>
	''' The default value for the maximum width option.
	''' </summary>
	Private Const DefaultSetMaximumWidth As Boolean = False
		#End Region

	''' <summary>
	''' The associated list view.
	''' </summary>
	Private ReadOnly listView As BetterListView
	''' <summary>
	''' Indicates if the user interface is being updated.
	''' </summary>
	Private ReadOnly isUpdating As Boolean
	#End Region

	#Region "User interface access"
	#Region "Properties"
	''' <summary>
	''' Gets or sets the active <see cref="BetterListViewColumnReorderMode"/> controlled by this edit box.
	''' </summary>
	Private Property CurrentColumnReorderMode() As BetterListViewColumnReorderMode
		Get
			' This cast relies on the combo box entries being in the same order as the enum
			' values, starting at 0. See the fill loop in the constructor. If nothing is
			' selected, the index -1 gives an undefined mode.
			Return CType(Me.comboBoxReorderMode.SelectedIndex, BetterListViewColumnReorderMode)
		End Get
		Set(ByVal value As BetterListViewColumnReorderMode)
			' Raises SelectedIndexChanged, which is ignored while isUpdating is set.
			Me.comboBoxReorderMode.SelectedIndex = CInt(value)
		End Set
	End Property
	''' <summary>
	''' Gets or sets whether the columns can be sorted by clicking. This property is directly bound to the appropriate check box.
	''' </summary>
	Private Property CurrentMakeColumnsClickable() As Boolean
		Get
			Return Me.checkBoxMakeClickable.Checked
		End Get
		Set(ByVal value As Boolean)
			Me.checkBoxMakeClickable.Checked = value
		End Set
	End Property
	''' <summary>
	''' Gets or sets whether the columns can be resized. This property is directly bound to the appropriate check box.
	''' </summary>
	Private Property CurrentAllowColumnResize() As Boolean
		Get
			Return Me.checkBoxAllowResize.Checked
		End Get
		Set(ByVal value As Boolean)
			Me.checkBoxAllowResize.Checked = value
		End Set
	End Property
	''' <summary>
	''' Gets or sets whether the minimum width can be set. This property is directly bound to the appropriate check box.
	''' </summary>
	Private Property CurrentSetMinimumWidth() As Boolean
		Get
			Return Me.checkBoxMinimumWidth.Checked
		End Get
		Set(ByVal value As Boolean)
			Me.checkBoxMinimumWidth.Checked = value
		End Set
	End Property
	''' <summary>
	''' Gets or sets whether the maximum width can be set. This property is directly bound to the appropriate check box.
	''' </summary>
	Private Property CurrentSetMaximumWidth() As Boolean
		Get
			Return Me.checkBoxMaximumWidth.Checked
		End Get
		Set(ByVal value As Boolean)
			Me.checkBoxMaximumWidth.Checked = value
		End Set
	End Property
	#End Region
	#End Region

	#Region "Construction"
	''' <summary>
	''' Creates a new instance of <see cref="ColumnReorderOptionsControl"/>.
	''' </summary>
	Public Sub New()
		' This constructor leaves listView as Nothing and never calls UpdateView, which needs
		' it.
		MyBase.New()

		' Required for designer support
		InitializeComponent()
	End Sub
	''' <summary>
	''' Creates a new instance of <see cref="ColumnReorderOptionsControl"/> associated to a list view.
	''' </summary>
	Public Sub New(ByVal listView As BetterListView)
		' Runs InitializeComponent first, so the combo box and check boxes exist before
		' defaults are written to them.
		Me.New()

		' Bind properties
		Me.listView = listView

		' Fill dialog with default values (without triggering a refresh)
		Me.isUpdating = True
		Me.comboBoxReorderMode.BeginUpdate()
		' Enum.GetNames returns names ordered by value, so item index i is the mode with value
		' i, provided the values run 0, 1, 2...
		For Each modeName As String In [Enum].GetNames(GetType(BetterListViewColumnReorderMode))
			Me.comboBoxReorderMode.Items.Add(modeName)
		Next modeName
		Me.comboBoxReorderMode.EndUpdate()
		' Each setter raises a change event. isUpdating makes the handlers skip these, so
		' UpdateView runs only once, below.
		Me.CurrentColumnReorderMode = DefaultColumnReorderMode
		Me.CurrentMakeColumnsClickable = DefaultMakeColumnsClickable
		Me.CurrentAllowColumnResize = DefaultAllowColumnResize
		Me.CurrentSetMinimumWidth = DefaultSetMinimumWidth
		Me.CurrentSetMaximumWidth = DefaultSetMaximumWidth
		' Must be cleared before UpdateView and before user input, or later changes would
		' never reach the list view.
		Me.isUpdating = False

		' Update view
		Me.UpdateView()
	End Sub
	#End Region

	#Region "Element changes handling"
	''' <summary>
	''' Is called when the selected reorder mode has changed.
	''' </summary>
	Private Sub ComboBoxReorderModeOnSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboBoxReorderMode.SelectedIndexChanged
		' isUpdating is ReadOnly, so it can only be True inside the constructor. After
		' construction every change updates the view.
		If Me.isUpdating Then
			Return
		End If

		Me.UpdateView()
	End Sub
	''' <summary>
	''' Is called when a checkbox is checked or not.
	''' </summary>
	Private Sub CheckBoxOnCheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles checkBoxMakeClickable.CheckedChanged, checkBoxAllowResize.CheckedChanged, checkBoxMinimumWidth.CheckedChanged, checkBoxMaximumWidth.CheckedChanged
		If Me.isUpdating Then
			Return
		End If

		' Do update
		Me.UpdateView()
	End Sub
	''' <summary>
	''' Updates the list view with the current settings.
	''' </summary>
	Private Sub UpdateView()
		' The column settings are applied together between BeginUpdate and EndUpdate.
		Me.listView.BeginUpdate()
		Me.listView.ColumnReorderMode = Me.CurrentColumnReorderMode
		Dim makeColumnsClickable As Boolean = Me.CurrentMakeColumnsClickable
		Dim allowColumnResize As Boolean = Me.CurrentAllowColumnResize
		Dim setMinimumWidth As Boolean = Me.CurrentSetMinimumWidth
		Dim setMaximumWidth As Boolean = Me.CurrentSetMaximumWidth
		For Each header As BetterListViewColumnHeader In Me.listView.Columns
			header.AllowResize = allowColumnResize
			' Every header gets the same style, so columns are either all sortable by clicking
			' or all read-only.
			header.Style = (If(makeColumnsClickable, BetterListViewColumnHeaderStyle.ClickableSort, BetterListViewColumnHeaderStyle.ReadOnly))
			' 0 means no lower bound. With both options on, widths stay within 64 to 256, so
			' the 64-wide Track column is at the minimum.
			header.MinimumWidth = (If(setMinimumWidth, 64, 0))
			' Integer.MaxValue means no upper bound.
			header.MaximumWidth = (If(setMaximumWidth, 256, Integer.MaxValue))
		Next header
		Me.listView.EndUpdate()
		' Only the check boxes are disabled. Their checked state still sets MinimumWidth and
		' MaximumWidth in the loop above.
		Me.checkBoxMinimumWidth.Enabled = allowColumnResize
		Me.checkBoxMaximumWidth.Enabled = allowColumnResize
	End Sub
	#End Region
End Class
