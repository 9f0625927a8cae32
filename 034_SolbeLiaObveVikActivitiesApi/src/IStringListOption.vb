''' <summary>
''' String-valued prompt option with a settable integer Height.
''' </summary>
Public Interface IStringListOption
    Inherits IValueOption(Of String)
    Property Height As Integer
End Interface
