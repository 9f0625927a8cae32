''' <summary>
''' Settings error that carries only a message, also caught as InvalidSettingsException.
''' </summary>
Public Class WorkerRootNotSetException
    Inherits InvalidSettingsException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
