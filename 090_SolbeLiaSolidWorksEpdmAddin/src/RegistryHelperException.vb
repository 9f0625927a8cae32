''' <summary>
''' Signals registry access failures raised by RegistryHelper, optionally wrapping the original
''' exception.
''' </summary>
Public Class RegistryHelperException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
