' Performs the base login, then sets HTTP Basic authentication from the agent id and password on
' the api's shared HttpClient.
Imports System.Net.Http.Headers
Imports System.Text

Public Class AgentCredentials
    Inherits PlatformCredentials

    Private _agentId As String
    Private _agentPassword As String

    Public Sub New(ByVal securityContext As String, ByVal agentId As String, ByVal agentPassword As String)
        MyBase.New(securityContext)

        _agentId = agentId
        _agentPassword = agentPassword
    End Sub

    Public Overrides Async Function DoLogin(ByVal api As PlatformApi) As Task
        Await MyBase.DoLogin(api)
        Dim authParams = $"{_agentId}:{_agentPassword}"
        Dim authString = Convert.ToBase64String(Encoding.UTF8.GetBytes(authParams))

        ' As a default header it goes on every later request from this client; for example, the
        ' pair "a:b" is sent as "Basic YTpi".
        api.HttpClient.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", authString)

    End Function

End Class
