''' <summary>
''' Defines the exceptions for platform connection failures. PlatformConnectionException derives
''' from ApplicationException, and the login, unauthorized-access and logout exceptions derive from
''' it, so a caller can catch all of them through the base type. Every class offers a message-only
''' constructor and one that also keeps the causing exception as its inner exception.
''' </summary>
Public Class PlatformConnectionException
    Inherits ApplicationException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

Public Class LoginFailedException
    Inherits PlatformConnectionException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

Public Class UnauthorizedAccessException
    Inherits PlatformConnectionException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class

Public Class LogoutFailedException
    Inherits PlatformConnectionException

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

End Class
