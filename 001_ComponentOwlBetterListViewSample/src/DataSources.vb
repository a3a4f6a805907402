' Builds the four sample data sources. Each builder returns its results through ByRef parameters:
' the bound object, a display member, and a set of column descriptions. GetDataSource chooses the
' builder by DataSourceType. DataBindOptionsControl.UpdateView uses the display member when
' columns are not bound and the column descriptions in Custom mode, then binds the object to both
' the list view and the grid. Each call builds new objects, so rebinding always starts from the
' original rows. The private constructor prevents instances of this class.
Imports System.Reflection
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports ComponentOwl.BetterListView

''' <summary>
''' Factory class for data sources.
''' </summary>
Friend NotInheritable Class DataSources

  ''' <summary>
  ''' Manifest resource name of the embedded XML file. GetManifestResourceStream returns Nothing
  ''' when no resource has exactly this name.
  ''' </summary>
  Private Const PathDataTable As String = "ComponentOwl.BetterListView.Samples.northwind.xml"

  Private Sub New()
    ' Do not allow instances
  End Sub

  ''' <summary>
  ''' Dispatches on the source type. For an unknown value it throws before any ByRef argument is
  ''' assigned, so the caller's variables keep their previous values.
  ''' </summary>
  Public Shared Sub GetDataSource(sourceType As DataSourceType, ByRef dataSource As Object, ByRef displayMember As String, _
    ByRef customColumns() As CustomColumnInfo)

    Select Case sourceType
      Case DataSourceType.ArrayString
        GetDataSourceArrayString(dataSource, displayMember, customColumns)
      Case DataSourceType.ListPerson
        GetDataSourceListPerson(dataSource, displayMember, customColumns)
      Case DataSourceType.DataTable
        GetDataSourceDataTable(dataSource, displayMember, customColumns)
      Case DataSourceType.DataView
        GetDataSourceDataView(dataSource, displayMember, customColumns)
      Case Else
        Throw New ApplicationException(String.Format("Unknown bound object type: '{0}'.", sourceType))
    End Select
  End Sub

  ''' <summary>
  ''' With an empty display member, each string item is shown as itself. The second column binds to
  ''' String.Length, so "Elephant" shows 8. A VB array declared with upper bound 1 holds two
  ''' elements.
  ''' </summary>
  Private Shared Sub GetDataSourceArrayString(ByRef dataSource As Object, ByRef displayMember As String, ByRef customColumns() As CustomColumnInfo)
    ' Create data source
    dataSource = New String() {"Amoeba", "Banana", "Center", "Data", "Elephant", "Fast", "Gender"}

    ' Set display member (Text)
    displayMember = String.Empty

    ' Create manual columns
    customColumns = New CustomColumnInfo(1) {}
    customColumns(0) = New CustomColumnInfo("Text", String.Empty)
    customColumns(1) = New CustomColumnInfo("Text Length", "Length")
  End Sub

  Private Shared Sub GetDataSourceListPerson(ByRef dataSource As Object, ByRef displayMember As String, ByRef customColumns() As CustomColumnInfo)
    ' Create data source
    Dim persons() As Person = New Person(4) {}
    ' The S suffix makes each age a Short literal, matching the type of Person.Age.
    persons(0) = New Person("Lucy Linsey", 67S, PersonGender.Female)
    persons(1) = New Person("Joshua Grant", 32S, PersonGender.Male)
    persons(2) = New Person("Alice Bowman", 25S, PersonGender.Female)
    persons(3) = New Person("Norman Osbourne", 52S, PersonGender.Male)
    persons(4) = New Person("Oleg Kandinskij", 40S, PersonGender.Male)

    ' Wraps the array in a List(Of Person) so the bound object is a list rather than a fixed
    ' array.
    dataSource = New List(Of Person)(persons)

    ' Set display member
    displayMember = "Name"

    ' Create manual columns
    customColumns = New CustomColumnInfo(2) {}
    customColumns(0) = New CustomColumnInfo("Person Name", "Name")
    ' Age is the only column here given a value member as well as a display member.
    customColumns(1) = New CustomColumnInfo("Person age (years)", "Age", "Age")
    customColumns(2) = New CustomColumnInfo("Male/Female", "Gender")
  End Sub

  Private Shared Sub GetDataSourceDataTable(ByRef dataSource As Object, ByRef displayMember As String, ByRef customColumns() As CustomColumnInfo)
    ' Create data source
    Dim customerDataSet As New DataSet("Northwind")
    ' The Using block disposes the resource stream once ReadXml has filled the DataSet.
    Using stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(DataSources.PathDataTable)
      customerDataSet.ReadXml(stream)
    End Using

    ' Only the first table read from the XML is bound.
    dataSource = customerDataSet.Tables(0)

    ' Set display member
    displayMember = "ContactName"

    ' Create manual columns
    customColumns = New CustomColumnInfo(3) {}
    customColumns(0) = New CustomColumnInfo("Contact title", "ContactTitle")
    customColumns(1) = New CustomColumnInfo("Contact name", "ContactName")
    customColumns(2) = New CustomColumnInfo("Company name", "CompanyName")
    customColumns(3) = New CustomColumnInfo("Country", "Country")
  End Sub

  Private Shared Sub GetDataSourceDataView(ByRef dataSource As Object, ByRef displayMember As String, ByRef customColumns() As CustomColumnInfo)
    Dim table As DataTable = New DataTable()
    table.Columns.Add("Code", GetType(String))
    table.Columns.Add("Name", GetType(String))
    ' This column stores the enum values themselves. The readable text is kept in a separate
    ' column added below.
    table.Columns.Add("AspectRatio", GetType(AspectRatio))
    table.Columns.Add("PercentUsers", GetType(Single))

    table.Rows.Add("XGA", "eXtended Graphics Array", AspectRatio.Ratio4_3, 5.64F)
    table.Rows.Add("XGA+", "eXtended Graphics Array Plus", AspectRatio.Ratio4_3, 1.1F)
    table.Rows.Add("WXGA", "Widescreen eXtended Graphics Array", AspectRatio.Ratio5_3, 0.61F)
    ' The table has no primary key, so rows that repeat a code such as "WXGA" are accepted.
    table.Rows.Add("WXGA", "Widescreen eXtended Graphics Array", AspectRatio.Ratio8_5, 4.21F)
    table.Rows.Add("SXGA (UVGA)", "Super eXtended Graphics Array", AspectRatio.Ratio4_3, 1.02F)
    table.Rows.Add("SXGA", "Super eXtended Graphics Array", AspectRatio.Ratio5_4, 13.24F)
    table.Rows.Add("WXGA", "Wide XGA resolution", AspectRatio.Ratio16_9, 1.39F)
    table.Rows.Add("WXGA", "Wide XGA resolution", AspectRatio.Ratio16_9, 5.48F)
    table.Rows.Add("WSXGA", "Widescreen Super eXtended Graphics Array", AspectRatio.Ratio8_5, 9.31F)
    table.Rows.Add("HD+", "High Definition Plus", AspectRatio.Ratio16_9, 3.88F)
    table.Rows.Add("UXGA", "Ultra eXtended Graphics Array", AspectRatio.Ratio4_3, 0.95F)
    table.Rows.Add("WSXGA+", "Widescreen Super eXtended Graphics Array Plus", AspectRatio.Ratio8_5, 19.64F)
    table.Rows.Add("FullHDTV", "Full High Definition Television", AspectRatio.Ratio16_9, 21.14F)
    table.Rows.Add("WUXGA", "Widescreen Ultra eXtended Graphics Array", AspectRatio.Ratio8_5, 7.6F)

    ' Add a control column
    table.Columns.Add("AspectRatioDisplay", GetType(String))
    ' The display column is added after the rows exist, so each row is filled here. For example, a
    ' row holding Ratio8_5 gets "8:5 (16:10)".
    For Each row As DataRow In table.Rows
      row("AspectRatioDisplay") = GetAspectRatioDisplayName(CType(row("AspectRatio"), AspectRatio))
    Next

    ' Create data view
    dataSource = New DataView(table)

    ' Set display member
    displayMember = "Name"

    ' Create manual columns
    customColumns = New CustomColumnInfo(3) {}
    customColumns(0) = New CustomColumnInfo("Abbreviation", "Code")
    customColumns(1) = New CustomColumnInfo("Description", "Name")
    ' Text is shown from the string column, while the value member points at the enum column.
    customColumns(2) = New CustomColumnInfo("Aspect ratio", "AspectRatioDisplay", "AspectRatio")
    customColumns(3) = New CustomColumnInfo("Users (%)", "PercentUsers", "PercentUsers")
  End Sub

  ''' <summary>
  ''' Maps each AspectRatio to its label. An unmapped value throws, which would abort the fill loop
  ''' in GetDataSourceDataView.
  ''' </summary>
  Private Shared Function GetAspectRatioDisplayName(ratio As AspectRatio) As String
    Select Case ratio
      Case AspectRatio.Ratio5_4
        Return "5:4"
      Case AspectRatio.Ratio4_3
        Return "4:3"
      Case AspectRatio.Ratio5_3
        Return "5:3 (15:9)"
      Case AspectRatio.Ratio8_5
        Return "8:5 (16:10)"
      Case AspectRatio.Ratio16_9
        Return "16:9"
      Case Else
        Throw New ApplicationException(String.Format("Unknown aspect ratio: '{0}'.", ratio))
    End Select
  End Function
End Class
