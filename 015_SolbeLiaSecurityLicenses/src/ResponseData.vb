' Pairs typed Data with the raw response text. Setting Content recomputes ServerError, which
' becomes 500 only when the text starts with <html> in any letter case and contains "Server Error
' (500)", and 0 otherwise.
Partial Public Class ResponseData(Of T)
    Public Property Data As T

    Private _content As String
    Public Property Content As String
        Get
            Return _content
        End Get
        Set(value As String)
            _content = value
            _serverError = 0
            If IsHtml AndAlso _content.Contains("Server Error (500)") Then
                _serverError = 500
            End If
        End Set
    End Property

    Public ReadOnly Property IsHtml As Boolean
        Get
            Return _content.ToUpperInvariant.StartsWith("<HTML>")
        End Get
    End Property

    Private _serverError As Integer
    Public ReadOnly Property ServerError As Integer
        Get
            Return _serverError
        End Get
    End Property

End Class
