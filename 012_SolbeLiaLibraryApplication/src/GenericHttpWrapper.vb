Imports System.Net.Http
Imports System.Threading.Tasks

Namespace SolbeLia.Library.Application
    Partial Public Class GenericHttpWrapper
        Inherits HttpClientWrapper
        ''' <summary>
        ''' This Patch hides the base Patch with the same signature and, unlike that one, writes no
        ''' trace event.
        ''' </summary>
        Public Async Function Patch(ByVal url As String, ByVal data As FormUrlEncodedContent) As Task(Of HttpResponseMessage)
            Dim _method As New HttpMethod("PATCH")
            ' The url is joined to the base address as text, not resolved as a Uri.
            Dim _request As New HttpRequestMessage(_method, String.Format(Me._client.BaseAddress.ToString() + url))
            _request.Content = data
            Dim response As HttpResponseMessage = Await Me._client.SendAsync(_request)
            Return response
        End Function
    End Class
End Namespace
