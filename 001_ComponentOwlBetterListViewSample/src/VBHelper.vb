''' <summary>
''' Declares enumerations and one delegate shared by the samples for options such as aspect ratio,
''' column binding, data source kind, group layout, insertion mark placement and item comparer, plus
''' sample data for persons, hockey positions and tasks. GetDataSourceTypeDelegate takes its
''' argument ByRef, so the called method can set the data source type for its caller.
''' </summary>
Friend Enum AspectRatio
   Ratio5_4
   Ratio4_3
   Ratio5_3
   Ratio8_5
   Ratio16_9
End Enum

Friend Enum ColumnBindingMethod
   None
   Enabled
   Custom
End Enum

Friend Enum DataSourceType
   ArrayString
   ListPerson
   DataTable
   DataView
End Enum

Friend Delegate Sub GetDataSourceTypeDelegate(ByRef dataSourceType As DataSourceType)

Friend Enum GroupLayout
   Vertical
   Horizontal
   Custom
End Enum

Friend Enum InsertionMarkPlacement
   InsideGroup
   AfterFirstItem
End Enum

Friend Enum ItemComparerType
   [Default]
   Natural
   Custom
End Enum

Friend Enum PersonGender
   Male
   Female
End Enum

Friend Enum PlayerPosition
   Centre
   Defenceman
   Forward
   Goaltender
   LeftWing
   RightWing
End Enum

Friend Enum TaskListViewColumnType
   None
   Name
   Priority
   DateCreated
   PercentDone
   Urgent
End Enum

Friend Enum TaskPriority
   None
   Low
   Medium
   High
   Urgent
End Enum
