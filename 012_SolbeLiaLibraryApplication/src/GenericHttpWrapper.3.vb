' Sends PATCH requests through the inherited client: the target URI is the base address text with
' the relative path appended, and the response is returned without a status check.
Imports System.Net.Http
Imports System.Runtime.Serialization.Json
Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json
Imports SolbeLia.Library.Common

Namespace SolbeLia.Library.Application
    Public Class GenericHttpWrapper
        Inherits HttpClientWrapper

        '' <summary>
        '' Sends a PATCH request as an asynchronous operation to the HttpClient.BaseAddress.
        '' </summary>
        Public Async Function PatchAsync(requestUri As String, content As HttpContent) As Task(Of HttpResponseMessage)

            Dim patchMethod As New HttpMethod("PATCH")
            ' Plain text join with no slash added; BaseAddress must be set or ToString throws.
            Dim request As New HttpRequestMessage(patchMethod, String.Format(Me.BaseAddress.ToString & requestUri))
            Dim response As HttpResponseMessage

            request.Content = content
            response = Await Me.SendAsync(request)

            Return response

        End Function

    End Class

End Namespace
