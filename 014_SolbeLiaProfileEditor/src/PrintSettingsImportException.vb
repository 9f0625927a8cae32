''' <summary>
''' Plain Exception subclass with message-only and message-plus-inner-exception constructors, named
''' for print-settings import errors.
''' </summary>
Public Class PrintSettingsImportException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
