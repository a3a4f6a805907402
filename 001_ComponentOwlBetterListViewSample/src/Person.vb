Imports System.ComponentModel

''' <summary>
''' A person.
''' </summary>
Friend NotInheritable Class Person

  Private m_Name As String

  Public Property Name As String
    Get
      Return m_Name
    End Get
    Set(value As String)
      m_Name = value
    End Set
  End Property

  Private m_Age As Short
  <DisplayName("Age (years)")>
  Public Property Age As Short
    Get
      Return m_Age
    End Get
    Set(value As Short)
      m_Age = value
    End Set
  End Property

  Private m_Gender As PersonGender
  Public Property Gender As PersonGender
    Get
      Return m_Gender
    End Get
    Set(value As PersonGender)
      m_Gender = value
    End Set
  End Property

  ''' <summary>
  ''' Parameterless construction yields an empty name, age 20 and Male.
  ''' </summary>
  Public Sub New()
    Me.New(String.Empty, 20S, PersonGender.Male)
  End Sub

  Public Sub New(name As String, age As Short, gender As PersonGender)
    Me.Name = name
    Me.Age = age
    Me.Gender = gender
  End Sub

  ''' <summary>
  ''' Wherever the object itself is turned into text, its name is shown.
  ''' </summary>
  Public Overrides Function ToString() As String
    Return Name
  End Function
End Class
