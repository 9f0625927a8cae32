' Carries an activation failure with a message and optional inner exception, and can also keep the
' request body that was posted and the reply text that came back.
Namespace SolbeLia.Library.Application
''' <summary>
''' PostData and ReturnContent stay Nothing unless the four-argument constructor supplies the posted
''' body and the server reply.
''' </summary>
Public Class ActivationException
    Inherits System.Exception

    Private ReadOnly _postData As String
    Private ReadOnly _returnContent As String

    Public ReadOnly Property PostData() As String
        Get
            Return _postData
        End Get
    End Property

    Public ReadOnly Property ReturnContent() As String
        Get
            Return _returnContent
        End Get
    End Property

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)

    End Sub

    ''' <summary>
    ''' Both strings are stored exactly as passed, Nothing included, so callers reading PostData or
    ''' ReturnContent must allow for Nothing even with this overload.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal innerException As Exception, ByVal postData As String, ByVal returnContent As String)
        MyBase.New(message, innerException)
        _postData = postData
        _returnContent = returnContent
    End Sub

End Class
End Namespace
