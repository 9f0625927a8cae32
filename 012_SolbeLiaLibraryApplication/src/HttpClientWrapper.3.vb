' Gives the wrapper a PATCH call: it builds a request from a string verb, targets the base address
' followed by the caller's path, attaches the content and awaits SendAsync, returning whatever
' response arrives.
Imports System.Net.Http
Imports System.Runtime.Serialization.Json
Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json
Imports SolbeLia.Library.Common

Namespace SolbeLia.Library.Application

    Partial Public MustInherit Class HttpClientWrapper

        '' <summary>
        '' Sends a PATCH request as an asynchronous operation to the HttpClient.BaseAddress.
        '' </summary>
        Public Async Function PatchAsync(requestUri As String, content As HttpContent) As Task(Of HttpResponseMessage)

            Dim patchMethod As New HttpMethod("PATCH")
            ' A path such as 'items/1' only lands under the base path when the base text ends in
            ' '/'.
            Dim request As New HttpRequestMessage(patchMethod, String.Format(Me.BaseAddress.ToString & requestUri))
            Dim response As HttpResponseMessage

            request.Content = content
            response = Await Me.SendAsync(request)

            Return response

        End Function

    End Class

End Namespace
