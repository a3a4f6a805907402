Namespace Global.ComponentOwl.Samples

	''' <summary>
	''' Marks a class as a sample of the browser, with its title, category and description.
	''' </summary>
	<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False)>
	Public NotInheritable Class SampleControlAttribute
		Inherits Attribute

		Public Sub New(title As String, category As String, description As String)
			Me.New(title, category, description, SampleOptions.None)
		End Sub

		Public Sub New(title As String, category As String, description As String, options As SampleOptions)
			Me.Title = title
			Me.Category = category
			Me.Description = description
			Me.Options = options
		End Sub

		Public ReadOnly Property Title As String
		''' <summary>
		''' Empty for the samples listed before every category.
		''' </summary>
		Public ReadOnly Property Category As String
		Public ReadOnly Property Description As String
		Public ReadOnly Property Options As SampleOptions

	End Class

End Namespace
