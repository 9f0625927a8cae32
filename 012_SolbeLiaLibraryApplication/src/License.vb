' Activates the workstation's license against a remote activation server and stores the resulting
' license as a file on disk. The constructor takes an ActivationContext that supplies the server,
' key, product, workstation and version. Activate and Deactivate build the same ActivationRequest
' from that context and post it as JSON through one shared HTTP client wrapper. Activate returns a
' file key, which GetFileStatus and GetFileContent accept to query the server. CreateLicenseFile
' writes the text it is given to the path that LicenseFile builds from the workstation settings,
' and Dispose releases the client.
Imports System.IO
Imports System.Net
Imports SolbeLia.GarneRia.Data
Imports SolbeLia.Interfaces.Translation
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public Class License
    Implements IDisposable
    ''' <summary>
    ''' Created in the constructor for the context's activation server and disposed with this
    ''' object. Activate, Deactivate, GetFileStatus and GetFileContent all send through it, using
    ''' paths relative to that server.
    ''' </summary>
    Private _client As HttpClientWrapper
    Private _context As ActivationContext
    Private _licenseFile As FileInfo
    Private disposedValue As Boolean

    Sub New(ByVal context As ActivationContext)
        ' The constructor reads context.ActivationServer on the next lines, so a missing context
        ' is rejected here before anything is built.
        If context Is Nothing Then Throw New ArgumentNullException("context")
        _context = context
        _client = New GarneRiaServicesWrapper(context.ActivationServer)
    End Sub

    Shared Sub New()
        ' Runs once, before the first use of License. ServicePointManager is process-wide, so this
        ' sets TLS 1.2 for every later ServicePointManager-based connection in the application,
        ' not only for this class.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
    End Sub

    ''' <summary>
    ''' Setting a new context after construction does not rebuild _client, which still targets the
    ''' original server. It also does not reset a LicenseFile path that is already cached.
    ''' </summary>
    Public Property Context() As ActivationContext
        Get
            Return _context
        End Get
        Set(ByVal value As ActivationContext)
            _context = value
        End Set
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            ' True as soon as a file exists at the license path; the file's content is not read or
            ' checked.
            Return LicenseFile.Exists
        End Get
    End Property

    Public ReadOnly Property ExpirationDate() As DateTime
        Get
            Throw New NotImplementedException
        End Get
    End Property

    Public ReadOnly Property LicenseFile() As FileInfo
        Get
            ' Built on first access and then cached, so later changes to the workstation's
            ' directory or file name are not picked up. For example, directory C:\Lic and name
            ' a.lic give C:\Lic\a.lic.
            If _licenseFile Is Nothing Then
                _licenseFile = New FileInfo(Context.Workstation.LicenseDirectory & Path.DirectorySeparatorChar & Context.Workstation.LicenseFileName)
            End If
            Return _licenseFile
        End Get
    End Property

    ''' <summary>
    ''' Creates the license file in the filesystem.
    ''' </summary>
    ''' <param name="content"></param>
    Public Sub CreateLicenseFile(ByVal content As String)
        ' This Indent pairs with the Unindent at the end of the method. The inner pairs nest the
        ' logged content and the file entry one level deeper.
        Log.Indent("CreateLicenseFile")
        'Does License directory exists...
        If Not Directory.Exists(Context.Workstation.LicenseDirectory) Then
            Log.TraceInformation("License directory '{0}' does not exists. Create directory.", Context.Workstation.LicenseDirectory)
            ' Creates the license directory when it is missing, because the StreamWriter below
            ' cannot create it.
            Directory.CreateDirectory(Context.Workstation.LicenseDirectory)
        End If

        Dim licenseFileInfo = Me.LicenseFile
        If licenseFileInfo.Exists Then
            ' Any earlier license is removed first, so afterwards the file holds exactly the new
            ' content.
            licenseFileInfo.Delete()
        End If

        'Write response to file...
        Log.TraceInformation("Write license content:")
        Log.Indent("CreateLicenseFile")
        Log.TraceInformation(content)
        Log.Unindent("CreateLicenseFile")
        ' A StreamWriter opened with only a path creates the file and writes UTF-8. Using disposes
        ' it even if Write throws.
        Using sw As StreamWriter = New StreamWriter(licenseFileInfo.FullName)
            sw.Write(content)
            sw.Close()
        End Using
        Log.Indent("CreateLicenseFile")
        ' Logged after the Using block, so the file is already closed when its entry is recorded.
        Log.TraceData(TraceEventType.Information, New FileLogEntry(licenseFileInfo))
        Log.Unindent("CreateLicenseFile")
        Log.Unindent("CreateLicenseFile")
    End Sub

    Public Function Activate() As String
        Log.TraceMethod(System.Reflection.MethodInfo.GetCurrentMethod)
        Log.Indent("Activate")
        Dim request As New ActivationRequest With {.Key = _context.ActivationKey,
                                                   .Product = _context.Product.Abbreviation,
                                                   .LicenseType = _context.LicenseType.Name,
                                                   .Workstation = _context.Workstation.Name,
                                                   .HostId = _context.Workstation.HostId,
                                                   .Version = _context.Version.AsString}

        ' The client's base address is logged because the post below sends only a relative path.
        Log.TraceInformation($"Using base address: {_client.ServerInfo.BaseAddress.AbsoluteUri}")

        ' First call activation service to create the license file...
        Dim licenceFileUri = New Uri(_context.ActivationServer.BaseAddress, _context.ActivationServer.LicenseActivatePath)
        Dim result As ResponseData(Of ActivationResult)
        ' The absolute URI built above is used only to label exceptions; the post itself passes
        ' the relative activation path to _client.
        Try
            result = _client.PostJSON(Of ActivationRequest, ActivationResult)(_context.ActivationServer.LicenseActivatePath, request)
        Catch ex As Exception
            ' Wraps any transport or serialization error with code -1 and keeps the original as
            ' the inner exception. Every failure raised locally in this method uses -1, while
            ' server-reported failures carry the server's own status.
            Throw New LicenseActivationFailedException(-1, ex.Message, licenceFileUri, ex)
        End Try
        If result.Data Is Nothing Then
            ' Data is Nothing when the body could not be read as ActivationResult. The raw Content
            ' is appended to the message so the reply can be seen.
            Throw New LicenseActivationFailedException(-1, $"Could not convert server response as '{GetType(ActivationResult).Name}'" & vbCrLf _
                                                                         & result.Content, licenceFileUri)
        End If
        If result.Data.Status Is Nothing Then Throw New LicenseActivationFailedException(-1, "Server response status info was null.", licenceFileUri)

        ' Activation continues only for status Pk 0 or 4. Any other value, for example 7, is
        ' thrown with 7 as the code and the server's own message.
        Select Case result.Data.Status.Pk
            Case 0, 4
            Case Else
                Throw New LicenseActivationFailedException(result.Data.Status.Pk, result.Data.Status.Message, licenceFileUri)
        End Select
        ' An accepted status is still rejected if no file key came back, because the key is this
        ' method's only result.
        If String.IsNullOrEmpty(result.Data.FileKey) Then Throw New LicenseActivationFailedException(-1, "Could not get license file key from activation response.", licenceFileUri)
        Log.Indent("Activate")
        Log.TraceInformation("Creating license file...")
        Dim fileKey = result.Data.FileKey
        Log.Unindent("Activate")
        Return fileKey
    End Function

    Public Function GetFileStatus(ByVal fileKey As String) As Integer
        Dim licenceFileStatusUri = _context.ActivationServer.LicenseFileStatusPath(fileKey)
        Dim getUri = New Uri(_context.ActivationServer.BaseAddress, licenceFileStatusUri)
        Dim resultObject = _client.GetJSON(Of LicenseFileStatusResult)(licenceFileStatusUri)
        If resultObject.Data Is Nothing Then Throw New LicenseFileStatusFailedException($"Could not convert server response as '{GetType(LicenseFileStatusResult).Name}'")

        ' Returns the server's status number unchanged; this method does not interpret it.
        Return resultObject.Data.Status.Pk
    End Function

    Public Function GetFileContent(fileKey As String) As String
        Dim downloadUri = _context.ActivationServer.LicenseFileDownloadPath(fileKey)
        ' Returns the response body as plain text, which has the form CreateLicenseFile takes as
        ' its content.
        Dim resultObject = _client.GetContent(downloadUri)
        Return resultObject.Data
    End Function

    Public Sub Deactivate()
        ' Sends the same request fields as Activate, but to the release path. A successful reply
        ' is only traced; nothing on disk changes here.
        Dim request As New ActivationRequest With {.Key = _context.ActivationKey,
                                                   .Product = _context.Product.Abbreviation,
                                                   .LicenseType = _context.LicenseType.Name,
                                                   .Workstation = _context.Workstation.Name,
                                                   .HostId = _context.Workstation.HostId,
                                                   .Version = _context.Version.AsString}

        Dim releaseUri = New Uri(_context.ActivationServer.BaseAddress, _context.ActivationServer.LicenseReleasePath)
        Dim result As ResponseData(Of ActivationResult)
        Try
            result = _client.PostJSON(Of ActivationRequest, ActivationResult)(_context.ActivationServer.LicenseReleasePath, request)
        Catch ex As Exception
            ' Transport failures are wrapped with code -1 and the absolute release URI, as in
            ' Activate.
            Throw New LicenseActivationFailedException(-1, ex.Message, New Uri(_context.ActivationServer.BaseAddress, _context.ActivationServer.LicenseReleasePath), ex)
        End Try
        If result.Data Is Nothing Then
            Throw New LicenseActivationFailedException(-1, $"Could not convert server response as '{GetType(ActivationResult).Name}'" & vbCrLf _
                                                                         & result.Content, releaseUri)
        End If

        If result IsNot Nothing Then System.Diagnostics.Trace.WriteLine(result.ToString)
    End Sub

#Region " IDisposable Support "
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls do nothing. The client is disposed only on the explicit
        ' path, where disposing is True.
        If Not Me.disposedValue Then
            If disposing Then
                If _client IsNot Nothing Then
                    CType(_client, IDisposable).Dispose()
                    _client = Nothing
                End If
            End If
            Me.disposedValue = True
        End If
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
