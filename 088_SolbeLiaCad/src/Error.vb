''' <summary>
''' Error record holding only a free-text description; brackets escape the VB keyword Error.
''' </summary>
Public Class [Error]

    Private _description As String

    Public Property Description() As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
End Class
