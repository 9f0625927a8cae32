''' <summary>
''' Command credentials as a username and password pair that the caller can set.
''' </summary>
Public Interface IHttpCommand
    Property Username() As String
    Property Password() As String
End Interface
