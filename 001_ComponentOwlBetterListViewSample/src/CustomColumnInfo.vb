''' <summary>
''' Holds information about custom (manual) columns.
''' </summary>
Friend NotInheritable Class CustomColumnInfo
  ''' <summary>
  ''' All fields are ReadOnly and set only by the constructor, so an instance never changes after
  ''' creation.
  ''' </summary>
  Private ReadOnly m_text As String
  Public ReadOnly Property Text As String
    Get
      Return m_text
    End Get
  End Property

  Private ReadOnly m_displayMember As String
  Public ReadOnly Property DisplayMember As String
    Get
      Return m_displayMember
    End Get
  End Property

  Private ReadOnly m_valueMember As String
  Public ReadOnly Property ValueMember As String
    Get
      Return m_valueMember
    End Get
  End Property

  ''' <summary>
  ''' Initializes a new instance of the <see cref="CustomColumnInfo"/> class.
  ''' </summary>
  ''' <param name="text">The text for the column.</param>
  ''' <param name="displayMember">The display member.</param>
  Public Sub New(text As String, displayMember As String)
    ' When no value member is given, it becomes String.Empty, not Nothing. UpdateView copies it
    ' unchanged to the column header.
    Me.New(text, displayMember, String.Empty)
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the <see cref="CustomColumnInfo"/> class.
  ''' </summary>
  ''' <param name="text">The text for the column.</param>
  ''' <param name="displayMember">The display member.</param>
  ''' <param name="valueMember">The value member.</param>
  Public Sub New(text As String, displayMember As String, valueMember As String)
    m_text = text
    m_displayMember = displayMember
    m_valueMember = valueMember
  End Sub
End Class
