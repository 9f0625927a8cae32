''' <summary>
''' Exception subclass whose only constructor passes a message to Exception.
''' </summary>
Public Class SettingsException
    Inherits Exception
    Public Sub New(ByVal msg As String)
        MyBase.New(msg)
    End Sub
End Class
