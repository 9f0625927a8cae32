''' <summary>
''' Settings error that carries only a message and is caught as InvalidSettingsException.
''' </summary>
Public Class WorkerRootDoesNotExistException
    Inherits InvalidSettingsException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
