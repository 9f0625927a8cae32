''' <summary>
''' Passes a name and a string value unchanged to the CommandArgument(Of String) base.
''' </summary>
Public Class BooleanCommandArgument : Inherits CommandArgument(Of String)
    Sub New(ByVal name As String, ByVal value As String)
        MyBase.New(name, value)
    End Sub
End Class
