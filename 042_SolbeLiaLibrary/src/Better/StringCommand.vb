' Command whose TypedValue is just its raw string. Its constructors forward to the base class.
Namespace Better

  Public Class StringCommand
    Inherits Command

    Public Sub New(ByVal command As Command, ByVal value As String)
      MyBase.New(command, value)
    End Sub

    Public Sub New(ByVal abbreviation As String)
      MyBase.New(abbreviation)
    End Sub

    Public Sub New(ByVal abbreviation As String, ByVal name As String)
      MyBase.New(abbreviation, name)
    End Sub

    Public Sub New(ByVal abbreviation As String, ByVal name As String, ByVal description As String)
      MyBase.New(abbreviation, name, description)
    End Sub

    Public Sub New(ByVal abbreviation As String, ByVal name As String, ByVal type As System.Type, ByVal description As String, ByVal example As String)
      MyBase.New(abbreviation, name, type, description, example)
    End Sub

    ''' <summary>
    ''' Also runs from the copy constructor, so a copy's TypedValue already holds the copied value.
    ''' </summary>
    Protected Overrides Sub OnValueChanged()
      MyBase.OnValueChanged()
      TypedValue = Value
    End Sub
  End Class

End Namespace
