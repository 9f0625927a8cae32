Imports SolbeLia.Library.Resources.Objects
Imports System
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Windows.Threading
Imports System.Runtime.CompilerServices

Namespace SolbeLia.Library.Application
Partial Public MustInherit Class HttpClientWrapper
    Implements IDisposable

    ''' <summary>
    ''' Sends PATCH to BaseAddress &amp; requestUri. The caller checks the status and disposes the
    ''' response.
    ''' </summary>
    Public Shared Async Function PatchAsync(ByVal client As HttpClient, ByVal requestUri As String, ByVal content As HttpContent) As Task(Of HttpResponseMessage)
        Dim method As New HttpMethod("PATCH")
        ' BaseAddress must not be Nothing. The joined text is used as a format string, so
        ' requestUri must contain no braces.
        Dim request As New HttpRequestMessage(method, String.Format(client.BaseAddress.ToString() & requestUri)) With {.Content = content}
        Dim response As HttpResponseMessage = Await client.SendAsync(request)
        Return response
    End Function

    ''' <summary>
    ''' Same joining rules as PatchAsync. The response is returned regardless of status code.
    ''' </summary>
    Public Shared Async Function PutAsync(ByVal client As HttpClient, ByVal requestUri As String, ByVal content As HttpContent) As Task(Of HttpResponseMessage)
        Dim method As New HttpMethod("PUT")
        Dim request As New HttpRequestMessage(method, String.Format(client.BaseAddress.ToString() & requestUri)) With {.Content = content}
        Dim response As HttpResponseMessage = Await client.SendAsync(request)
        Return response
    End Function
End Class
End Namespace
