Imports System.ComponentModel
Imports System.Windows.Forms
Imports ComponentOwl.BetterListView

''' <summary>
''' This control displays options for the data binding sample.
''' </summary>
<ToolboxItem(False)>
Partial Friend NotInheritable Class DataBindOptionsControl
  Inherits UserControl

  Private Const DefaultDataSourceType As DataSourceType = DataSourceType.ListPerson

  ''' <summary>
  ''' These defaults are applied once in the constructor while isUpdating is set. Changing them
  ''' changes the initial view only.
  ''' </summary>
  Private DefaultColumnBindingMethod As ColumnBindingMethod = ColumnBindingMethod.Custom

  Private Const DefaultBindPosition As Boolean = True

  ''' <summary>
  ''' Gets or sets the data source type.
  ''' </summary>
  Public Property CurrentDataSourceType As DataSourceType
    Get
      ' Radio buttons in the same group box uncheck each other. Any state where none of the first
      ' three is checked reads as DataView.
      If radioButtonDataSourceArrayString.Checked Then
        Return DataSourceType.ArrayString
      ElseIf radioButtonDataSourceListPerson.Checked Then
        Return DataSourceType.ListPerson
      ElseIf radioButtonDataSourceDataTable.Checked Then
        Return DataSourceType.DataTable
      Else  ' If radioButtonDataSourceDataView.Checked
        Return DataSourceType.DataView
      End If
    End Get

    Private Set(value As DataSourceType)
      ' Only the constructor calls this setter. An enum value without a radio button throws
      ' instead of leaving the old choice checked.
      Select Case value
        Case DataSourceType.ArrayString
          radioButtonDataSourceArrayString.Checked = True
        Case DataSourceType.ListPerson
          radioButtonDataSourceListPerson.Checked = True
        Case DataSourceType.DataTable
          radioButtonDataSourceDataTable.Checked = True
        Case DataSourceType.DataView
          radioButtonDataSourceDataView.Checked = True
        Case Else
          Throw New ApplicationException(String.Format("Unknown bound object type: '{0}'.", value))
      End Select
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the column binding method.
  ''' </summary>
  Private Property CurrentColumnBindingMethod As ColumnBindingMethod
    Get
      ' The combo index is cast straight to the enum, so the designer's item order must match the
      ' ColumnBindingMethod numbering. A value that matches no member ends in UpdateView's Case
      ' Else.
      Return CType(comboBoxOptionsColumnBindingMethod.SelectedIndex, ColumnBindingMethod)
    End Get

    Set(value As ColumnBindingMethod)
      ' A value outside 0 to Items.Count - 1 makes SelectedIndex throw
      ' ArgumentOutOfRangeException.
      comboBoxOptionsColumnBindingMethod.SelectedIndex = CInt(value)
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets whether the position and the selection are bound to <see cref="P:ComponentOwl.BetterListView.BetterListView.DataSource"/>.
  ''' </summary>
  ''' <seealso cref="P:ComponentOwl.BetterListView.BetterListView.DataBindPosition"/>
  Private Property CurrentBindPosition As Boolean
    Get
      Return checkBoxOptionsBindPosition.Checked
    End Get

    Set(value As Boolean)
      checkBoxOptionsBindPosition.Checked = value
    End Set
  End Property

  ''' <summary>
  ''' The bound listview.
  ''' </summary>
  Private ReadOnly listView As BetterListView

  ''' <summary>
  ''' The bound DataGridView
  ''' </summary>
  Private ReadOnly dataGridView As DataGridView

  ''' <summary>
  ''' Identifies whether the view is updating.
  ''' </summary>
  Private ReadOnly isUpdating As Boolean

  ''' <summary>
  ''' This constructor leaves listView and dataGridView as Nothing. Only the two-argument
  ''' constructor builds an instance whose handlers can update a view.
  ''' </summary>
  Public Sub New()
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="DataBindOptionsControl"/> class.
  ''' </summary>
  ''' <param name="listView">The listview to be bound.</param>
  ''' <param name="dataGridView">The dataGridView to be bound.</param>
  Public Sub New(listView As BetterListView, dataGridView As DataGridView)
    Me.listView = listView
    Me.dataGridView = dataGridView

    ' Initialize
    InitializeComponent()

    ' Initialize the options
    isUpdating = True
    ' Each setter raises a change handler. isUpdating makes those handlers return, so the view is
    ' built once below. The field is ReadOnly, so this guard can only be raised here in the
    ' constructor.
    CurrentDataSourceType = DefaultDataSourceType
    CurrentColumnBindingMethod = DefaultColumnBindingMethod
    CurrentBindPosition = DefaultBindPosition
    isUpdating = False

    ' Update view
    UpdateView()
  End Sub

  ''' <summary>
  ''' Handles the CheckedChanged event of a radio button.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="eventArgs">The <see cref="EventArgs" /> instance containing the event data.</param>
  Private Sub RadioButtonObjectOnCheckedChanged(sender As Object, eventArgs As EventArgs)
    If isUpdating Then Return

    ' Update view
    UpdateView()
  End Sub

  ''' <summary>
  ''' Handles the SelectedIndexChanged event of the comboBoxOptionsColumnBindingMethod control.
  ''' </summary>
  ''' <param name="sender">The source of the event.</param>
  ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
  Private Sub ComboBoxOptionsColumnBindingMethodOnSelectedIndexChanged(sender As Object, e As EventArgs)
    If isUpdating Then Return

    UpdateView()
  End Sub

  ''' <summary>
  ''' Handles the CheckedChanged event of <see cref="CheckBox"/>.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="eventArgs">The <see cref="EventArgs" /> instance containing the event data.</param>
  Private Sub CheckBoxOptionsOnCheckedChanged(sender As Object, eventArgs As EventArgs)
    If isUpdating Then Return

    ' Update view
    UpdateView()
  End Sub

  ''' <summary>
  ''' Updates the view based on the current view properties.
  ''' </summary>
  Private Sub UpdateView()
    ' Get data source
    Dim dataSource As Object = Nothing
    Dim displayMember As String = Nothing
    Dim customColumns() As CustomColumnInfo = Nothing
    ' A new source object is built on every call. Edits, sorting and reordering from the previous
    ' binding are dropped.
    DataSources.GetDataSource(CurrentDataSourceType, dataSource, displayMember, customColumns)

    ' Binding happens last on purpose: unbind, rebuild the columns, set DataBindPosition, then
    ' bind. That way the list view reads the source with its final column setup.
    listView.BeginUpdate()

    ' Unbind
    listView.DataSource = Nothing

    ' Clear columns
    listView.Columns.Clear()

    ' Bind Columns
    Select Case CurrentColumnBindingMethod
      ' Without columns only the display member is shown, so the auto-resize below is skipped for
      ' this mode.
      Case ColumnBindingMethod.None
        ' Set properties
        listView.ColumnReorderMode = BetterListViewColumnReorderMode.None
        listView.DataBindColumns = False

        ' Set display member
        listView.DisplayMember = displayMember

      ' The list view creates the columns itself when DataSource is set. Their style can only be
      ' changed after the bind below.
      Case ColumnBindingMethod.Enabled
        ' Set properties
        listView.ColumnReorderMode = BetterListViewColumnReorderMode.DataBinding
        listView.DataBindColumns = True

        ' Automatically bind

      Case ColumnBindingMethod.Custom
        ' Set properties
        listView.ColumnReorderMode = BetterListViewColumnReorderMode.None
        listView.DataBindColumns = False

        ' Set display member(s)
        For Each columnInfo In customColumns
          ' ValueMember is String.Empty for columns built with the two-argument CustomColumnInfo
          ' constructor.
          Dim column As New BetterListViewColumnHeader() With { _
           .DisplayMember = columnInfo.DisplayMember, _
           .Style = BetterListViewColumnHeaderStyle.Sortable, _
           .Text = columnInfo.Text, _
           .ValueMember = columnInfo.ValueMember _
          }
          listView.Columns.Add(column)
        Next

      Case Else
        Throw New ApplicationException(String.Format("Unknown column binding method: '{0}'.", CurrentColumnBindingMethod))
    End Select

    ' Bind position
    listView.DataBindPosition = CurrentBindPosition

    ' Set datasource (bind)
    listView.DataSource = dataSource

    ' Resize columns
    If Not CurrentColumnBindingMethod = ColumnBindingMethod.None Then
      ' This runs after the bind so the columns have content to measure.
      listView.AutoResizeColumns(BetterListViewColumnHeaderAutoResizeStyle.ColumnContent, 16)
    End If

    ' Set automatically bound column header styles
    If CurrentColumnBindingMethod = ColumnBindingMethod.Enabled Then
      ' These columns exist only because DataSource was set above. Moving this loop before the
      ' bind would leave nothing to style.
      For Each boundColumn In listView.Columns
        boundColumn.Style = BetterListViewColumnHeaderStyle.Sortable
      Next
    End If

    listView.EndUpdate()

    ' Clearing first drops the grid columns built for the previous source. The grid is then bound
    ' to the same instance as the list view.
    dataGridView.Columns.Clear()
    dataGridView.DataSource = dataSource
  End Sub
End Class
