Imports System.IO
Imports SolbeLia.Interfaces
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Security


''' <summary>
''' Provides methods to manage the license life cycle. Use this class in your client implementation 
''' to activate or deactivate a license for a specific CAD folder.
''' </summary>
Public Class License

#Region "Private variables"
    ''' <summary>
    ''' HttpClient wrapper
    ''' </summary>
    Private _client As HttpClientWrapper

    ''' <summary>
    ''' Every server call reads its URLs, credentials and workstation data from this context.
    ''' The constructor rejects Nothing, but the Context setter accepts any value.
    ''' </summary>
    Private _context As ActivationContext

    ''' <summary>
    ''' Built once, on the first read of LicenseFile. Replacing Context afterwards does not
    ''' change this path.
    ''' </summary>
    Private _licenseFile As FileInfo
#End Region


    ''' <summary>
    ''' Provides methods to manage the license life cycle. Use this class in your client implementation 
    ''' to activate or deactivate a license for a specific CAD folder.
    ''' </summary>
    Public Sub New(ByVal context As ActivationContext)
        If (context Is Nothing) Then Throw New ArgumentNullException("context")
        Me._context = context
        ' One wrapper serves all calls, so each public method resets its BaseAddress before
        ' sending.
        Me._client = New HttpClientWrapper
    End Sub


    Public Property Context As ActivationContext
        Get
            Return Me._context
        End Get
        Set(ByVal value As ActivationContext)
            Me._context = value
        End Set
    End Property


    ''' <summary>
    ''' Indicates whether a valid license file exists.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Return Me.LicenseFile.Exists
        End Get
    End Property

    ''' <summary>
    ''' Gets the license file that was created after a successful activation.
    ''' </summary>
    Public ReadOnly Property LicenseFile() As FileInfo
        Get
            If (Me._licenseFile Is Nothing) Then
                ' The path is the directory, a separator and the file name, e.g. "C:\Lic" and
                ' "a.lic" give "C:\Lic\a.lic".
                Me._licenseFile = New FileInfo(Me.Context.Workstation.LicenseDirectory & Path.DirectorySeparatorChar & Me.Context.Workstation.LicenseFileName)
            End If
            Return Me._licenseFile
        End Get
    End Property

    ''' <summary>
    ''' Creates the license file with the content provided.
    ''' </summary>
    Public Sub CreateLicenseFile(ByVal content As String)
        Using tc As New TraceCategory
            ' Write to license file
            If Not Directory.Exists(Me.Context.Workstation.LicenseDirectory) Then
                Trace.TraceInformation("License directory '{0}' does not exists. Create directory.", Me.Context.Workstation.LicenseDirectory)
                ' CreateDirectory also creates any missing parent folders.
                Directory.CreateDirectory(Me.Context.Workstation.LicenseDirectory)
            End If

            Dim licenseFile As FileInfo = Me.LicenseFile
            ' The old file is removed before writing, so no earlier content survives even if
            ' the write below fails.
            If licenseFile.Exists Then
                Trace.TraceInformation("Deleting previous license file '{0}'", licenseFile.FullName)
                licenseFile.Delete()
            End If
            Trace.TraceInformation("Write license content:")
            Trace.Indent()
            ' The full licence content goes into the trace output.
            Trace.TraceInformation(content)
            Trace.Unindent()

            ' StreamWriter with a path creates or overwrites the file and writes UTF-8.
            Using Writer As New StreamWriter(licenseFile.FullName)
                Writer.Write(content)
                Writer.Close()
            End Using
            Trace.WriteLine(New FileLogEntry(licenseFile))
        End Using
    End Sub

#Region "Reset"
    ''' <summary>
    ''' Deletes the temporary license file if it exists.
    ''' </summary>
    Private Sub DeleteDummyLicenseFile()
        ' Indent and Unindent are paired so the trace nesting stays balanced even when no file
        ' exists.
        Trace.Indent()
        If (Me.LicenseFile.Exists) Then
            Trace.TraceInformation("Deleting license file: {0}", Me.LicenseFile.FullName)
            Me.LicenseFile.Delete()
            Trace.TraceInformation("License file deleted.")
        End If
        Trace.Unindent()
    End Sub
#End Region

#Region "Public API"
    ''' <summary>
    ''' Signs in with the context credentials and returns the token that the other calls put in
    ''' their Authorization header. Throws LicenseActivationFailedException with code -1 on an
    ''' HTML reply or an empty token.
    ''' </summary>
    Public Function GetAuthToken() As String
        Dim result As String
        Using tc As New TraceCategory
            Try
                ' initialize client
                Me._client.BaseAddress = Me._context.ActivationServer.BaseAddress
                Trace.TraceInformation(String.Format("Using base address: {0}", Me._client.BaseAddress.AbsoluteUri))

                ' Get token
                Dim headers As New Dictionary(Of String, String)()
                headers.Add("Content-type", "application/x-www-form-urlencoded")

                ' The values are inserted as given, e.g. user "u" and password "p" give
                ' "username=u&password=p".
                Dim postData As String = String.Format("username={0}&password={1}",
                                                       New Net.NetworkCredential(String.Empty, Me._context.ActivationServer.Username).Password,
                                                       New Net.NetworkCredential(String.Empty, Me._context.ActivationServer.Password).Password)

                ' TokenUrl is resolved against BaseAddress. The joined url below only goes
                ' into error reports.
                Dim responseData As ResponseData(Of TokenResult) = Me._client.PostJSON(Of TokenResult)(Me._context.ActivationServer.TokenPath, postData, headers, Nothing)
                Dim url As String = New Uri(Me._context.ActivationServer.BaseAddress, Me._context.ActivationServer.TokenPath).AbsoluteUri
                ' An HTML reply counts as a failed sign-in, and the page is appended to the
                ' message.
                If responseData.IsHtml Then Throw New LicenseActivationFailedException(-1, "Authentication failed." & vbCrLf & responseData.Content, url)
                If String.IsNullOrEmpty(responseData.Data.Token) Then Throw New LicenseActivationFailedException(-1, "Authentication returned an empty token.", url)

                result = responseData.Data.Token
            Finally
                Trace.Unindent()
            End Try
        End Using
        ' Reached only when no exception was thrown, so result is always a non-empty token.
        Return result
    End Function


    ''' <summary>
    ''' Activates a license.
    ''' </summary>
    ''' <param name="authToken">The activation token</param>
    ''' <returns>The license file key</returns>
    Public Function Activate(authToken As String) As String
        Dim fileKey As String = String.Empty
        Using tc As New TraceCategory

            Dim request As New ActivationRequest

            ' post data
            request.Key = Me._context.ActivationKey
            ' Activation sends no product, while Deactivate sends "any".
            request.Product = Nothing
            request.LicenseType = Me._context.LicenseType.Name
            request.ServerPort = Me._context.LicenseType.ServerPort
            request.ISVPort = Me._context.LicenseType.ISVPort
            request.Workstation = Me._context.Workstation.Name
            request.HostId = Me._context.Workstation.HostId
            request.Version = Me._context.Version.AsString
            request.ActivateForDays = Me._context.LicenseType.ActivateForDays

            Trace.TraceInformation("Activation request:")
            Trace.WriteLine(request)

            ' initialize client
            Me._client.BaseAddress = Me._context.ActivationServer.BaseAddress
            Trace.TraceInformation("Using base address: {0}", Me._client.BaseAddress.AbsoluteUri)

            ' mime headers for post
            Dim postMimeHeaders As New Dictionary(Of String, String)
            postMimeHeaders.Add("Content-type", "application/json")

            ' authentication token
            Dim requestHeaders As New Dictionary(Of String, String)
            ' AuthorizationHeader is a format string whose {0} takes the token, e.g. "Token
            ' {0}" with "abc" gives "Token abc".
            Dim authorization As String = Me._context.ActivationServer.AuthorizationHeader(authToken)
            requestHeaders.Add("Authorization", authorization)

            ' activation url
            Dim activationUrl As String = New Uri(Me._context.ActivationServer.BaseAddress, Me._context.ActivationServer.LicenseActivatePath).AbsoluteUri
            Trace.TraceInformation("Activate url: '{0}'", activationUrl)

            ' do the job
            Dim responseData As ResponseData(Of ActivationResult) = Nothing
            Try
                responseData = Me._client.PostJSON(Of ActivationResult)(Me._context.ActivationServer.LicenseActivatePath, request, postMimeHeaders, requestHeaders)
            Catch ex As Exception

                ' Reraise
                Throw New LicenseActivationFailedException(-1, ex.Message, activationUrl, ex)
            End Try


            ' Nothing here means the reply could not be read as ActivationResult. The raw
            ' reply is added to the message.
            If responseData.Data Is Nothing Then
                Throw New LicenseActivationFailedException(-1, String.Format("Could not convert server response as '{0}'" & vbCrLf & responseData.Content, GetType(ActivationResult).Name), activationUrl)
            End If
            ' Only status 0 and 4 continue. Any other status is thrown with the server's own
            ' code and message.
            Select Case responseData.Data.Status.Pk
                Case 0 ' The license is now activated !
                    ' nothing to do !
                Case 4

                Case Else
                    Throw New LicenseActivationFailedException(responseData.Data.Status.Pk, responseData.Data.Status.Message, activationUrl)
            End Select
            ' Even an accepted status must carry a file key.
            If String.IsNullOrEmpty(responseData.Data.FileKey) Then
                Throw New LicenseActivationFailedException(-1, "Could not get license file key from activation response.", activationUrl)
            End If
            fileKey = responseData.Data.FileKey
        End Using
        Return fileKey
    End Function

    ''' <summary>
    ''' Gets the status of the file activation.
    ''' </summary>
    ''' <param name="authToken">Authentication token.</param>
    ''' <param name="fileKey">File key provided after the Activation step.</param>
    ''' <returns>Status code indicating the status of the activation file.</returns>
    ''' <remarks>
    ''' <para>0 A valid activation file exists.</para>
    ''' <para>1 The activation file has been revoked.</para>
    ''' <para>2 The activation file has expired.</para>
    ''' </remarks>
    Public Function GetFileStatus(ByVal authToken As String, ByVal fileKey As String) As Integer
        ' -1 is never returned, because the code either assigns the server status or throws.
        Dim result As Integer = -1
        Using tc As New TraceCategory
            ' initialize client
            Me._client.BaseAddress = Me._context.ActivationServer.BaseAddress
            Trace.TraceInformation(String.Format("Using base address: {0}", Me._client.BaseAddress.AbsoluteUri))

            ' authentication token
            Dim requestHeaders As New Dictionary(Of String, String)
            Dim authorization As String = Me._context.ActivationServer.AuthorizationHeader(authToken)
            requestHeaders.Add("Authorization", authorization)

            ' site url: send token via url
            Dim url As String = Me._context.ActivationServer.LicenseFileStatusPath(fileKey)
            ' There is no Try here, so transport errors from GetJSON reach the caller
            ' unwrapped.
            Dim responseData As ResponseData(Of LicenseFileStatusResult) = Me._client.GetJSON(Of LicenseFileStatusResult)(url, requestHeaders)
            If responseData.Data IsNot Nothing Then
                result = responseData.Data.Status.Pk
            Else
                Throw New LicenseFileStatusFailedException(String.Format("Could not convert server response as '{0}'", GetType(LicenseFileStatusResult).Name))
            End If
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Downloads a file with the specified file key from the activation server.
    ''' </summary>
    ''' <param name="authToken">Authentication token.</param>
    ''' <param name="fileKey">File key provided after the Activation step.</param>
    ''' <returns>The license file content.</returns>
    Public Function GetFileContent(ByVal authToken As String, ByVal fileKey As String) As String

        Dim result As String = String.Empty

        Using tc As New TraceCategory

            ' initialize client
            Me._client.BaseAddress = Me._context.ActivationServer.BaseAddress
            Trace.TraceInformation(String.Format("Using base address: {0}", Me._client.BaseAddress.AbsoluteUri))

            ' authentication token
            Dim requestHeaders As New Dictionary(Of String, String)
            Dim authorization As String = Me._context.ActivationServer.AuthorizationHeader(authToken)
            requestHeaders.Add("Authorization", authorization)

            ' retrieve url
            Dim url As String = Me._context.ActivationServer.LicenseFileDownloadPath(fileKey)
            ' The body is returned as received, with no status check or conversion.
            Dim responseData As ResponseData(Of String) = Me._client.GetContent(url, requestHeaders)
            result = responseData.Data
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Success here only means the reply could be read as ActivationResult. Its status is not
    ''' examined.
    ''' </summary>
    Public Sub Deactivate(ByVal authToken As String)
        Using tc As New TraceCategory
            Dim request As New ActivationRequest
            request.Key = Me._context.ActivationKey
            ' Ports and ActivateForDays are not sent when releasing.
            request.Product = "any"
            request.LicenseType = Me._context.LicenseType.Name
            request.Workstation = Me._context.Workstation.Name
            request.HostId = Me._context.Workstation.HostId
            request.Version = Me._context.Version.AsString

            Me._client.BaseAddress = Me._context.ActivationServer.BaseAddress
            Trace.TraceInformation(String.Format("Using base address: {0}", Me._client.BaseAddress.AbsoluteUri))

            ' Used only in exceptions. The request posts to the relative ReleaseUrl.
            Dim url As String = New Uri(Me._context.ActivationServer.BaseAddress, Me._context.ActivationServer.LicenseReleasePath).AbsoluteUri


            ' mime headers for post
            Dim postMimeHeaders As New Dictionary(Of String, String)
            postMimeHeaders.Add("Content-type", "application/json")


            ' authentication token
            Dim requestHeaders As New Dictionary(Of String, String)
            Dim authorization As String = Me._context.ActivationServer.AuthorizationHeader(authToken)
            requestHeaders.Add("Authorization", authorization)


            ' do the job
            Dim responseData As ResponseData(Of ActivationResult) = Nothing
            Try
                responseData = Me._client.PostJSON(Of ActivationResult)(Me._context.ActivationServer.LicenseReleasePath, request, postMimeHeaders, requestHeaders)
            Catch ex As Exception

                ' Reraise
                Throw New LicenseActivationFailedException(-1, ex.Message, url, ex)
            End Try

            If responseData.Data Is Nothing Then
                Throw New LicenseActivationFailedException(-1, String.Format("Could not convert server response as '{0}'" & vbCrLf & responseData.Content, GetType(ActivationResult).Name), url)
            End If
        End Using
    End Sub

#End Region


End Class
