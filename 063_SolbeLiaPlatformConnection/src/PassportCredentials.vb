' Logs in and out through the passport service with a user name and password. DoLogin runs the
' base login, gets a login ticket, and posts it with the encoded credentials to the passport login
' URL that names the application service URL. It then follows the redirect back to that service.
' DoLogout requests the passport logout page and expects a redirect to its login page. Both wrap
' each failure with the original as inner exception.
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Web

Public Class PassportCredentials
    Inherits PlatformCredentials
    Private _userName As String
    Private _password As String

    Public Sub New(ByVal securityContext As String, ByVal userName As String, ByVal password As String)
        MyBase.New(securityContext)

        _userName = userName
        _password = password
    End Sub

    Public Overrides Async Function DoLogin(ByVal api As PlatformApi) As Task
        Await MyBase.DoLogin(api)

        ' Each failure is caught at the end and rewrapped in a new LoginFailedException. This
        ' includes the LoginFailedExceptions thrown below, so callers see the outer message with
        ' the first one as inner exception.
        Try
            Dim obtainLoginTicketResult = Await api.Passport.GetLoginTicket()
            If obtainLoginTicketResult Is Nothing OrElse String.IsNullOrEmpty(obtainLoginTicketResult.LoginTicket) Then
                Throw New ApplicationException("Login failed: failed to get login ticket.")
            End If
            Dim serviceUrl = api.Application.GetServiceUrl()
            ' The service URL travels as a query value of the login URL, so it is encoded; for
            ' example, ':' becomes "%3a" and '?' becomes "%3f".
            Dim serviceEncoded = HttpUtility.UrlEncode(serviceUrl)
            Dim loginUriBuilder = api.Passport.UriBuilder.WithPath($"login?service={serviceEncoded}")
            Dim encode As Func(Of String, String) = New Func(Of String, String)(Function(s As String) HttpUtility.UrlEncode(s))
            ' User name and password are encoded so that characters such as '&' or '=' cannot
            ' split the form fields. The ticket is sent exactly as returned.
            Dim content = $"lt={obtainLoginTicketResult.LoginTicket}&username={encode(_userName)}&password={encode(_password)}"
            Dim postContent = New StringContent(content, Encoding.UTF8, "application/x-www-form-urlencoded")
            Dim loginResponse = Await api.HttpClient.PostAsync(loginUriBuilder.BuildUrl(), postContent)
            ' Success is signalled only by a 302 Found redirect. Any other status, including 200,
            ' counts as a failed initial login.
            If loginResponse.StatusCode = HttpStatusCode.Found Then
                Dim location = loginResponse.Headers.Location.ToString()
                ' The redirect must point back into the service URL, compared case-insensitively.
                ' It is then followed so the service side of the login completes.
                If location.StartsWith(serviceUrl, StringComparison.CurrentCultureIgnoreCase) Then
                    loginResponse = Await api.HttpClient.GetAsync(location)
                    Trace.TraceInformation("Service login was successful.")
                    ' Cookies are looked up by the scheme, host and port of the login URL only,
                    ' with its path and query dropped.
                    Dim authority As String = New Uri(loginUriBuilder.BuildUrl()).GetLeftPart(UriPartial.Authority)
                    Dim cookies = api.Cookies.GetCookies(New System.Uri(authority))

                    Trace.TraceInformation($"{cookies.Count} cookies")
                Else
                    Throw New LoginFailedException($"Service login failed, redirect URI = {location}")
                End If
            Else
                Throw New LoginFailedException($"Initial login failed, response status = {loginResponse.StatusCode}")
            End If
        Catch ex As Exception
            Throw New LoginFailedException($"Service login failed, exception occurred: {ex.Message}.", ex)
        End Try
    End Function

    Public Overrides Async Function DoLogout(ByVal api As PlatformApi) As Task
        Try
            Dim logoutUriBuilder = api.Passport.UriBuilder.WithPath("logout")
            Dim logoutResponse = Await api.HttpClient.GetAsync(logoutUriBuilder.BuildUrl())

            If logoutResponse.StatusCode = HttpStatusCode.Found Then
                ' A logout counts as done only when the Location is exactly this relative passport
                ' login path.
                If logoutResponse.Headers.Location.OriginalString <> "/3DPassport/login" Then
                    Throw New PlatformConnectionException($"Logout failed, redirect uri = {logoutResponse.Headers.Location.OriginalString}")
                End If
            Else
                Throw New PlatformConnectionException($"Logout failed, response status = {logoutResponse.StatusCode}")
            End If
        Catch ex As Exception
            Throw New PlatformConnectionException($"Service logout failed, exception occurred: {ex.Message}.", ex)
        End Try
    End Function

End Class
