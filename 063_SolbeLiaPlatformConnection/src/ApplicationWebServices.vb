''' <summary>
''' Wraps calls under the application resource path of the api. GetServiceUrl builds the enovia URL
''' with the upper-cased tenant in the query, which the passport login names as its service.
''' GetCsrfToken fetches a token and replaces any ENO_CSRF_TOKEN default header, so later requests
''' send it. GetLoginTicket fetches a ticket.
''' </summary>
Public Class ApplicationWebServices
    Inherits PlatformWebServices

    Public Sub New(ByVal api As PlatformApi)
        MyBase.New(api, "enovia/resources/v1/application")
    End Sub

    Public Function GetServiceUrl() As String
        Return Api.UriBuilder.WithPath("enovia").BuildUrl() & $"/?tenant={Api.TenantId.ToUpper()}"

    End Function

    Public Async Function GetCsrfToken() As Task(Of CsrfTokenResult)
        Dim uriBuilder = Me.UriBuilder.WithPath("CSRF")
        Dim result = Await Api.GetObject(Of CsrfTokenResult)(uriBuilder)
        Api.HttpClient.DefaultRequestHeaders.Remove("ENO_CSRF_TOKEN")
        Api.HttpClient.DefaultRequestHeaders.Add("ENO_CSRF_TOKEN", result.Csrf.Value)
        Return result
    End Function


    Public Async Function GetLoginTicket() As Task(Of LoginTicketResult)
        Dim uriBuilder = Me.UriBuilder.WithPath("ticket/get?runasctx=preferred")
        Return Await Api.GetObject(Of LoginTicketResult)(uriBuilder)
    End Function

End Class
