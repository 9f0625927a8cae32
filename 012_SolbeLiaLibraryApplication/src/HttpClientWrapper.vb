Imports System.Net.Http
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading.Tasks
Imports SolbeLia.Library.Common

Namespace SolbeLia.Library.Application

    Partial Public MustInherit Class HttpClientWrapper
        Implements IDisposable

        ''' <summary>
        ''' BaseAddress must be set, and url is appended to its text, so "items/1" after a base
        ''' ending in "api/" gives ".../api/items/1". The response is returned whatever its status
        ''' code, so the caller checks for success.
        ''' </summary>
        Public Async Function Put(ByVal url As String, ByVal data As FormUrlEncodedContent) As Task(Of HttpResponseMessage)
            Me._traceSource.TraceEvent(TraceEventType.Verbose, 0, "Sending PUT request to {0}", url)
            Dim _method As New HttpMethod("PUT")
            Dim _request As New HttpRequestMessage(_method, Me._client.BaseAddress.ToString() + url)
            _request.Content = data
            Dim response As HttpResponseMessage = Await Me._client.SendAsync(_request)
            Return response
        End Function

        ''' <summary>
        ''' The verb is built by hand because HttpMethod has no Patch member in .NET Framework 4.8.
        ''' </summary>
        Public Async Function Patch(ByVal url As String, ByVal data As FormUrlEncodedContent) As Task(Of HttpResponseMessage)
            Me._traceSource.TraceEvent(TraceEventType.Verbose, 0, "Sending PATCH request to {0}", url)
            Dim _method As New HttpMethod("PATCH")
            Dim _request As New HttpRequestMessage(_method, Me._client.BaseAddress.ToString() + url)
            _request.Content = data
            Dim response As HttpResponseMessage = Await Me._client.SendAsync(_request)
            Return response
        End Function

    End Class

End Namespace
