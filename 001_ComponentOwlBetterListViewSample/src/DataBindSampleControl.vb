' Wires up the data binding sample. The content control's list view and grid are given to a
' DataBindOptionsControl, which binds data into both. When the content control raises
' GetDataSourceType, the answer is read back from that options control.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports ComponentOwl.BetterListView
Imports ComponentOwl.Samples

''' <summary>
''' This control displays the data binding sample.
''' </summary>
<ToolboxItem(False)>
<SampleControlAttribute("Data Binding", "Main features", "Full support of complex data binding (populating, editing, reordeing and sorting).", SampleOptions.ShowOptions)>
Friend NotInheritable Class DataBindSampleControl
  Inherits SampleControl

  Public Sub New()
    Dim contentControl As DataBindContentControl = New DataBindContentControl()
    AddHandler contentControl.GetDataSourceType, AddressOf ContentControlOnGetDataSourceType
    ' The options control receives the same list view and grid instances that the content control
    ' exposes, and its constructor immediately runs UpdateView to bind them.
    Dim optionsControl As DataBindOptionsControl = New DataBindOptionsControl(contentControl.ControlListView, contentControl.ControlDataGridView)
    Me.SetControls(contentControl.ControlListView, contentControl, optionsControl)
  End Sub

  ''' <summary>
  ''' The ByRef parameter lets this handler write its answer into the variable of the code that
  ''' raised the event.
  ''' </summary>
  Private Sub ContentControlOnGetDataSourceType(ByRef dataSourceType As DataSourceType)
    dataSourceType = CType(OptionsControl, DataBindOptionsControl).CurrentDataSourceType
  End Sub
End Class
