''' <summary>
''' Thrown by RemoteCommandEngine.RunTasks when no ping reply arrives within one second.
''' </summary>
Public Class RpcPingFailedException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

End Class
