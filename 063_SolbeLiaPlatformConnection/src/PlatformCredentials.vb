Public MustInherit Class PlatformCredentials

    Private _securityContext As String
    Protected Sub New(ByVal securityContext As String)
        _securityContext = securityContext
    End Sub

    Public ReadOnly Property SecurityContext() As String
        Get
            Return _securityContext
        End Get
    End Property

    Public Overridable Function DoLogin(ByVal api As PlatformApi) As Task
        ' Add appends, so any earlier value is removed first. The base
        ' DoLogout leaves the header in place.
        api.HttpClient.DefaultRequestHeaders.Remove("SecurityContext")
        api.HttpClient.DefaultRequestHeaders.Add("SecurityContext", _securityContext)
        Return Task.CompletedTask
    End Function

    Public Overridable Function DoLogout(ByVal api As PlatformApi) As Task
        Return Task.CompletedTask
    End Function

End Class
