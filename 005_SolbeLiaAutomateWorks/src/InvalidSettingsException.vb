''' <summary>
''' Exception that gets thrown when the settings are not valid.
''' </summary>
Public Class InvalidSettingsException
    Inherits Exception

    ''' <summary>
    ''' Passes the message straight to Exception and keeps no inner exception.
    ''' </summary>
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

End Class
