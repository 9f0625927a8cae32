' Performs blocking HTTP GET and POST calls with HttpClient and traces each step: the request URL,
' the request and content headers, the post body, the response headers and the response text.
' Every public method builds a new HttpClient, applies headers through SetRequestHeaders, copies
' BaseAddress onto it, waits on the send and read tasks, and then logs through LogResponseHeaders
' and LogResultContent. Each returns a ResponseData whose Content holds the raw body. GetJSON and
' PostJSON also try JSON.GetObject on that body and leave Data at its default when this raises
' SerializationException.
Imports System.Net.Http
Imports SolbeLia.Library
Imports System.Runtime.Serialization
Imports System.Reflection

Partial Public Class HttpClientWrapper

  ''' <summary>
  ''' Assigned to each new client, so a relative url resolves against it; when it is Nothing, the
  ''' url passed in must be absolute or HttpClient rejects the request.
  ''' </summary>
  Public Property BaseAddress As Uri

  ''' <summary>
  ''' The status code is never checked: whatever body comes back, error pages included, is stored in
  ''' both Data and Content.
  ''' </summary>
  Public Function GetContent(url As String, requestHeaders As Dictionary(Of String, String)) As ResponseData(Of String)
    Log.TraceMethod(MethodBase.GetCurrentMethod)
    Dim response As New ResponseData(Of String)
    Log.Indent
    Log.TraceInformation("Get GET response of type '{0}'", GetType(String).FullName)
    Log.TraceHeader("Request URL")
    Log.Indent
    Log.TraceInformation(url)
    Log.Unindent
    Try
      Using client As New HttpClient
        client.DefaultRequestHeaders.Clear()
        SetRequestHeaders(client, requestHeaders)
        client.BaseAddress = Me.BaseAddress

        Dim resultString As String
        Dim responseTask As Task(Of HttpResponseMessage) = client.GetAsync(url)
        ' Wait blocks the calling thread, and a network failure surfaces here as an
        ' AggregateException that leaves this method after the Finally runs.
        responseTask.Wait()
        Dim readTask As Task(Of String) = responseTask.Result.Content.ReadAsStringAsync
        readTask.Wait()
        resultString = readTask.Result

        LogResponseHeaders(responseTask.Result.Headers)
        LogResultContent(resultString)
        response.Data = resultString
        response.Content = resultString
      End Using
    Finally
      Log.Unindent
    End Try

    Return response
  End Function

  ''' <summary>
  ''' Text counts as HTML only if, after leading whitespace, it begins with the exact case-sensitive
  ''' '&lt;!DOCTYPE html&gt;'; '&lt;!doctype html&gt;' or '&lt;html&gt;' would be logged as a
  ''' JsonEntry.
  ''' </summary>
  Private Function IsHtml(s As String) As Boolean
    Return s.TrimStart.StartsWith("<!DOCTYPE html>")
  End Function
  Private Sub LogResultContent(contentString As String)
    Log.TraceHeader("Result:")
    Log.Indent
    If IsHtml(contentString) Then
      Log.TraceData(TraceEventType.Information, New HtmlEntry("Got HTML response", contentString))
    Else
      Log.TraceData(TraceEventType.Information, New JsonEntry(contentString))
    End If
    Log.Unindent
  End Sub
  Private Sub LogResponseHeaders(headers As Net.Http.Headers.HttpResponseHeaders)
    Log.TraceHeader("Response Headers:")
    Log.Indent
    For Each item As KeyValuePair(Of String, IEnumerable(Of String)) In headers
      Log.TraceInformation("{0} = {1}", item.Key, item.Value)
    Next
    Log.Unindent
  End Sub
  ''' <summary>
  ''' Authorization values are written to the log as *** but sent unchanged, and the key match
  ''' ignores case. Headers go into DefaultRequestHeaders, which refuses content headers such as
  ''' Content-Type; those belong in SetContentHeaders. A Nothing or empty dictionary logs NONE and
  ''' sends no custom headers.
  ''' </summary>
  Private Sub SetRequestHeaders(client As HttpClient, requestHeaders As Dictionary(Of String, String))
    client.DefaultRequestHeaders.Clear()
    Log.TraceHeader("Request Headers")
    Log.Indent
    If requestHeaders Is Nothing OrElse requestHeaders.Count = 0 Then
      Log.TraceInformation("NONE")
    End If
    If requestHeaders IsNot Nothing Then
      For Each key As String In requestHeaders.Keys
        Dim logValue As String = requestHeaders(key)
        If String.Equals(key, "Authorization", StringComparison.OrdinalIgnoreCase) Then logValue = "***"
        Log.TraceInformation("{0} = {1}", key, logValue)
        client.DefaultRequestHeaders.Add(key, requestHeaders(key))
      Next
    End If
    Log.Unindent
  End Sub
  ''' <summary>
  ''' Clearing also drops the Content-Type of text/plain; charset=utf-8 that StringContent sets by
  ''' default. A post therefore carries a Content-Type only if contentHeaders supplies one, for
  ''' example application/json. Values here are logged unmasked.
  ''' </summary>
  Private Sub SetContentHeaders(content As HttpContent, contentHeaders As Dictionary(Of String, String))
    content.Headers.Clear()
    Log.TraceHeader("Content Headers")
    Log.Indent
    If contentHeaders Is Nothing OrElse contentHeaders.Count = 0 Then
      Log.TraceInformation("NONE")
    End If
    If contentHeaders IsNot Nothing Then
      For Each key In contentHeaders.Keys
        Log.TraceInformation("{0} = {1}", key, contentHeaders(key))
        content.Headers.Add(key, contentHeaders(key))
      Next
    End If
    Log.Unindent
  End Sub

  ''' <summary>
  ''' Follows the same request path as GetContent, then parses the body as T. Only
  ''' SerializationException is caught; in that case Data ends as T's default (Nothing for a class)
  ''' while Content still holds the raw text.
  ''' </summary>
  Public Function GetJSON(Of T)(url As String, requestHeaders As Dictionary(Of String, String)) As ResponseData(Of T)
    Log.TraceMethod(MethodBase.GetCurrentMethod)
    Dim response As New ResponseData(Of T)
    Log.Indent
    Log.TraceInformation("Get GET response of type '{0}'", GetType(T).FullName)
    Log.TraceHeader("Request URL")
    Log.Indent
    Log.TraceInformation(url)
    Log.Unindent
    Try
      Using client As New HttpClient
        client.DefaultRequestHeaders.Clear()
        SetRequestHeaders(client, requestHeaders)
        client.BaseAddress = Me.BaseAddress

        Dim resultString As String
        Dim responseTask As Task(Of HttpResponseMessage) = client.GetAsync(url)
        responseTask.Wait()
        Dim readTask As Task(Of String) = responseTask.Result.Content.ReadAsStringAsync
        readTask.Wait()
        resultString = readTask.Result

        LogResponseHeaders(responseTask.Result.Headers)
        LogResultContent(resultString)

        Log.TraceInformation("Try to convert response as '{0}'", GetType(T).FullName)
        Dim result As T = Nothing
        Try
          result = JSON.GetObject(Of T)(resultString)
          Log.TraceObject(result)
          response.Data = result
        Catch sx As SerializationException
          Log.TraceInformation("Could not deserialize content as JSON")
          Log.TraceException(sx)
        End Try
        response.Data = result
        response.Content = resultString
      End Using
    Finally
      Log.Unindent
    End Try
    Return response
  End Function

  ''' <summary>
  ''' A String postData is sent verbatim. Any other object is serialized by JSON.GetString, so
  ''' DataMember names become the keys: an ActivationRequest's Key, for example, goes out as
  ''' activation_key. postData must not be Nothing, since GetString calls GetType on it. Data is set
  ''' only when the response parses as T.
  ''' </summary>
  Public Function PostJSON(Of T)(url As String, postData As Object, contentHeaders As Dictionary(Of String, String), requestHeaders As Dictionary(Of String, String)) As ResponseData(Of T)
    Log.TraceMethod(MethodBase.GetCurrentMethod)
    Log.Indent
    Dim response As New ResponseData(Of T)
    Log.TraceInformation("Get POST response of type '{0}'", GetType(T).FullName)
    Log.TraceHeader("Request URL")
    Log.Indent
    Log.TraceInformation(url)
    Log.Unindent
    Try
      Using client As New HttpClient
        client.DefaultRequestHeaders.Clear()
        SetRequestHeaders(client, requestHeaders)
        client.BaseAddress = Me.BaseAddress

        Dim postDataString As String = String.Empty
        If TypeOf postData Is String Then
          postDataString = CType(postData, String)
        Else
          Log.TraceObject(postData)
          postDataString = JSON.GetString(postData)
        End If
        Log.TraceHeader("Post Data:")
        Log.Indent
        Log.TraceData(TraceEventType.Information, New JsonEntry(postDataString))
        Log.Unindent
        Dim content As New StringContent(postDataString)
        SetContentHeaders(content, contentHeaders)

        Dim resultString As String
        Dim responseTask As Task(Of HttpResponseMessage) = client.PostAsync(url, content)
        responseTask.Wait()
        Dim readTask As Task(Of String) = responseTask.Result.Content.ReadAsStringAsync
        readTask.Wait()
        resultString = readTask.Result

        LogResponseHeaders(responseTask.Result.Headers)
        LogResultContent(resultString)

        Log.TraceInformation("Try to convert response as '{0}'", GetType(T).FullName)
        Dim result As T = Nothing
        Try
          result = JSON.GetObject(Of T)(resultString)
          Log.TraceObject(result)
          response.Data = result
        Catch sx As SerializationException
          Log.TraceInformation("Could not deserialize content as JSON")
          Log.TraceException(sx)
        End Try
        response.Content = resultString
      End Using
    Finally
      Log.Unindent
    End Try
    Return response
  End Function

End Class
