Imports System.Net
Imports System.Net.Http
Imports System.Reflection
Imports SolbeLia.Library

''' <summary>
''' The session a ServerInfo wrapper keeps between requests: one handler holds the cookies the
''' server sets, starting with those given to the constructor, until the wrapper is disposed.
''' </summary>
Partial Public Class HttpClientWrapper
    Implements IDisposable

    Private _handler As HttpClientHandler

    ''' <summary>
    ''' BaseAddress followed by the ServerInfo's PathPrefix; request paths are relative to it.
    ''' </summary>
    Private ReadOnly Property ServiceAddress As Uri
        Get
            If _serverInfo Is Nothing Then
                Return BaseAddress
            End If
            Return New Uri(_serverInfo.BaseAddress, _serverInfo.PathPrefix)
        End Get
    End Property

    Private ReadOnly Property Handler As HttpClientHandler
        Get
            If _handler Is Nothing Then
                _handler = New HttpClientHandler() With {.CookieContainer = New CookieContainer()}
                If Not String.IsNullOrEmpty(_sessionCookies) Then
                    For Each pair In _sessionCookies.Split(";"c)
                        Dim parts = pair.Split(New Char() {"="c}, 2)
                        If parts.Length = 2 Then
                            _handler.CookieContainer.Add(ServiceAddress, New Cookie(parts(0).Trim(), parts(1).Trim()))
                        End If
                    Next
                End If
            End If
            Return _handler
        End Get
    End Property

    ''' <summary>
    ''' The session's cookies as one Cookie header value ("a=1; b=2"), which the constructor takes
    ''' back as sessionCookies.
    ''' </summary>
    Public Function EncodeCookies() As String
        Return Handler.CookieContainer.GetCookieHeader(ServiceAddress)
    End Function

    Public Function PutJSON(Of TRequest, TResult)(path As String, request As TRequest) As ResponseData(Of TResult)
        Log.TraceMethod(MethodBase.GetCurrentMethod)
        Log.Indent()
        Try
            Log.TraceInformation(path)
            Log.TraceObject(request)
            Dim content As New StringContent(JSON.GetString(request), Text.Encoding.UTF8, "application/json")
            Return Send(Of TResult)(Function(client) client.PutAsync(path, content))
        Finally
            Log.Unindent()
        End Try
    End Function

    ''' <summary>
    ''' Posts data as it is, with the given content type, for instance a form body.
    ''' </summary>
    Public Function PostRawData(Of T)(path As String, data As String, contentType As String) As ResponseData(Of T)
        Log.TraceMethod(MethodBase.GetCurrentMethod)
        Log.Indent()
        Try
            Log.TraceInformation(path)
            Dim content As New StringContent(data, Text.Encoding.UTF8, contentType)
            Return Send(Of T)(Function(client) client.PostAsync(path, content))
        Finally
            Log.Unindent()
        End Try
    End Function

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If _handler IsNot Nothing Then
            _handler.Dispose()
            _handler = Nothing
        End If
    End Sub

End Class
