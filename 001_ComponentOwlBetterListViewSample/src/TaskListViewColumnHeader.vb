''' <summary>
''' Specialized <see cref="BetterListViewColumnHeader" /> supporting column headers
''' used for displaying tasks.
''' </summary>
''' <remarks>
''' <para>Should be used in <see cref="TaskListView" />.</para>
''' </remarks>
Friend NotInheritable Class TaskListViewColumnHeader
	Inherits BetterListViewColumnHeader

	''' <summary>
	''' With None, TaskListView leaves the column with default drawing.
	''' </summary>
	Private m_columnType As TaskListViewColumnType = TaskListViewColumnType.None

	''' <summary>
	''' Gets or sets the type of this column to determine the type of data displayed in it.
	''' </summary>
	Public Property ColumnType() As TaskListViewColumnType
		Get
			Return m_columnType
		End Get
		Set
			m_columnType = value
		End Set
	End Property


	''' <summary>
	''' Initializes a new instance of the <see cref="TaskListViewColumnHeader" /> class
	''' with a given <see cref="BetterListViewColumnHeader.Text" /> and <see cref="BetterListViewColumnHeader.Width" />.
	''' </summary>
	''' <param name="columnType">
	''' The type of this column to determine the type of data displayed in it.
	''' </param>
	''' <param name="text">
	''' Initial value of <see cref="BetterListViewColumnHeader.Text" /> to display in this header.
	''' </param>
	''' <param name="width">
	''' Initial value of <see cref="BetterListViewColumnHeader.Width" /> for this header in pixels.
	''' </param>
	Public Sub New(columnType As TaskListViewColumnType, text As String, width As Integer)
		' Every task column is made sortable, whatever its type.
		MyBase.New(text, width)
		m_columnType = columnType
		Me.Style = BetterListViewColumnHeaderStyle.Sortable
	End Sub
End Class
