' Exception that carries an integer code and a Uri on top of its message and optional inner
' exception. Both values are fixed at construction and exposed read-only.
Namespace SolbeLia.Library.Application
Public Class LicenseActivationFailedException
    Inherits Exception

    ''' <summary>
    ''' May be Nothing; the constructors store whatever they are given.
    ''' </summary>
    Private ReadOnly _url As Uri
    Private ReadOnly _code As Integer

    Public ReadOnly Property Url() As Uri
        Get
            Return Me._url
        End Get
    End Property

    Public ReadOnly Property Code() As Integer
        Get
            Return Me._code
        End Get
    End Property

    Public Sub New(code As Integer, message As String, url As Uri)
        MyBase.New(message)
        Me._code = code
        Me._url = url
    End Sub

    Public Sub New(code As Integer, message As String, url As Uri, innerException As Exception)
        MyBase.New(message, innerException)
        Me._code = code
        Me._url = url
    End Sub

End Class

End Namespace
