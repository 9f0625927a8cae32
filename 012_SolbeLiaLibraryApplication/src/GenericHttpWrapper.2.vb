Imports SolbeLia.Library.Resources.ResourceManager
Imports Newtonsoft.Json.Linq
Imports System
Imports System.Net.Http
Imports System.Net.Http.Headers

Namespace SolbeLia.Library.Application
Public Class GenericHttpWrapper
    Inherits HttpClientWrapper

    ''' <summary>
    ''' Hides the base PatchAsync with the same behaviour. The caller owns and disposes the returned
    ''' response; the status code is not checked.
    ''' </summary>
    Public Shared Shadows Async Function PatchAsync(ByVal client As HttpClient, ByVal requestUri As String, ByVal content As HttpContent) As Task(Of HttpResponseMessage)
        Dim method As New HttpMethod("PATCH")
        Dim request As New HttpRequestMessage(method, String.Format(client.BaseAddress.ToString() & requestUri)) With {.Content = content}
        Dim response As HttpResponseMessage = Await client.SendAsync(request)
        Return response
    End Function
End Class
End Namespace
