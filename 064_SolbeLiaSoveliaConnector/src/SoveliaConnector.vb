' Keeps a Sovelia login session and its cached schema and language resources for one settings
' mode. The constructor prepares the cache folder and loads any schema.json and resources.json
' already there. ReadSettings then fills credentials, token and cookies from the SoveliaConnector
' section of the settings. LogIn builds a fresh SoveliaServicesWrapper from those values, reuses
' the session through a ping or logs in again, and then DownloadSchemaIfRequired refreshes the
' caches against the server's login details. SaveSettings and LogOut write state back, and only
' LogOut calls WriteToRegistry.
Imports System.Diagnostics
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Settings

Public Class SoveliaConnector
    Private _traceSource As New TraceSource("Sovelia Connector", SourceLevels.All)

#Region "Private Variables"
    Private _deviceType As String
    Private _cacheFolder As String
    Private _settings As SettingResource
    ''' <summary>
    ''' Names the subsection under SoveliaConnector that holds this mode's values, so each mode
    ''' keeps its own credentials, token and cookies.
    ''' </summary>
    Private _modeSectionId As String
    Private _baseAddress As Uri
    Private _services As SoveliaServicesWrapper
    Private _Username As String
    Private _Password As String
    Private _Language As String
    ''' <summary>
    ''' Token read by ReadSettings. It is reported only while no services wrapper exists; after that
    ''' the wrapper's live token is used instead.
    ''' </summary>
    Private _authToken As String
    Private _CachedSchema As SoveliaSchema
    Private _CachedResources As SoveliaResources
    ''' <summary>
    ''' Cookies as read from settings. They are handed to each new wrapper and checked by
    ''' NeedsLogin, but they are not refreshed from the live session; the Cookies property reads the
    ''' live session.
    ''' </summary>
    Private _cookies As String
#End Region

#Region "Public Properties"
    Public ReadOnly Property CacheFolder As String
        Get
            Return _cacheFolder
        End Get
    End Property

    Public ReadOnly Property SettingsRegistryKey As SettingResource
        Get
            Return _settings
        End Get
    End Property

    Public ReadOnly Property ModeSectionId As String
        Get
            Return _modeSectionId
        End Get
    End Property

    Public ReadOnly Property BaseAddress As Uri
        Get
            Return _baseAddress
        End Get
    End Property

    Public ReadOnly Property Services As SoveliaServicesWrapper
        Get
            Return _services
        End Get
    End Property

    Public Property Username As String
        Get
            Return _Username
        End Get
        Set
            _Username = Value
        End Set
    End Property

    Public Property Password As String
        Get
            Return _Password
        End Get
        Set
            _Password = Value
        End Set
    End Property

    Public Property Language As String
        Get
            Return _Language
        End Get
        Set
            _Language = Value
        End Set
    End Property

    ''' <summary>
    ''' SaveSettings writes this value, so a token gained by a later login is stored rather than the
    ''' one first read.
    ''' </summary>
    Public ReadOnly Property AuthToken As String
        Get
            If _services Is Nothing Then
                Return _authToken
            Else
                Return _services.AuthToken
            End If
        End Get
    End Property

    Public Property CachedSchema As SoveliaSchema
        Get
            Return _CachedSchema
        End Get
        Set
            _CachedSchema = Value
        End Set
    End Property

    Public Property CachedResources As SoveliaResources
        Get
            Return _CachedResources
        End Get
        Set
            _CachedResources = Value
        End Set
    End Property

    ''' <summary>
    ''' Empty until a services wrapper exists. After that it holds the wrapper's current cookies in
    ''' the encoded form that SaveSettings stores.
    ''' </summary>
    Public ReadOnly Property Cookies As String
        Get
            If _services Is Nothing Then
                Return String.Empty
            Else
                Return _services.EncodeCookies()
            End If
        End Get
    End Property

    ''' <summary>
    ''' True when any credential, the language or the stored cookies is null or empty, or when
    ''' either cache is missing. For example, a saved user whose resources.json was never written
    ''' still needs a login. Or evaluates both sides.
    ''' </summary>
    Public ReadOnly Property NeedsLogin As Boolean
        Get
            Return {Username, Password, Language, _cookies}.Any(AddressOf String.IsNullOrEmpty) Or
                New Object() {CachedSchema, CachedResources}.Any(Function(x) x Is Nothing)
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Fields are set before the folder check, so a null or empty folder throws
    ''' InvalidOperationException without touching disk. Settings are not read here, so ReadSettings
    ''' must run before LogIn to supply credentials.
    ''' </summary>
    Public Sub New(cacheFolder As String, settings As SettingResource, baseAddress As Uri, modeSectionId As String, deviceType As String)
        _cacheFolder = cacheFolder
        _settings = settings
        _modeSectionId = modeSectionId
        _baseAddress = baseAddress
        _deviceType = deviceType

        If String.IsNullOrEmpty(cacheFolder) Then
            Throw New InvalidOperationException("Cache folder is not specified.")
        End If

        ' -- Ensure cache directory exists
        If Not Directory.Exists(cacheFolder) Then
            Directory.CreateDirectory(cacheFolder)
        End If

        LoadCachedSchema()

    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' A missing file leaves the matching property as it was rather than clearing it.
    ''' </summary>
    Public Sub LoadCachedSchema()
        Dim schemaFile As String = Path.Combine(_cacheFolder, "schema.json")
        If File.Exists(schemaFile) Then
            _traceSource.TraceInformation("Loading cached schema from {0}", schemaFile)
            CachedSchema = SoveliaSchema.FromFile(schemaFile)
        End If

        schemaFile = Path.Combine(_cacheFolder, "resources.json")
        If File.Exists(schemaFile) Then
            _traceSource.TraceInformation("Loading cached resources from {0}", schemaFile)
            CachedResources = SoveliaResources.FromFile(schemaFile)
        End If
    End Sub

    Public Sub ReadSettings()
        _traceSource.TraceInformation("Reading settings from registry")
        ' The section and subsection must exist in the settings resource. SaveSettings and LogOut
        ' use this same path.
        Dim key = _settings.Sections("SoveliaConnector").Sections(_modeSectionId)

        Username = key.Settings("Username").Value
        Language = key.Settings("Language").Value
        _authToken = key.Settings("AuthToken").Value
        _cookies = key.Settings("Cookies").Value
        Dim encodedPassword = key.Settings("Password").Value
        ' A null password leaves Password unchanged. An empty string decodes to zero bytes, which
        ' UnprotectPassword passes through, giving an empty Password.
        If encodedPassword IsNot Nothing Then
            Dim arr = Convert.FromBase64String(encodedPassword)
            Password = Encoding.Unicode.GetString(UnprotectPassword(arr))
        End If
    End Sub

    ''' <summary>
    ''' Decrypts with DPAPI for the current Windows user, so only that user account can read what
    ''' SaveSettings wrote. Empty input is returned as is, and bytes that fail to decrypt are
    ''' returned unchanged, to be read directly as UTF-16 text.
    ''' </summary>
    Private Shared Function UnprotectPassword(data As Byte()) As Byte()
        If data.Length = 0 Then
            Return data
        End If
        Try
            Return ProtectedData.Unprotect(data, Nothing, DataProtectionScope.CurrentUser)
        Catch ex As CryptographicException
            ' Value written in the earlier plain encoding.
            Return data
        End Try
    End Function

    ''' <summary>
    ''' Only sets values on the settings object; nothing here calls WriteToRegistry. Password must
    ''' not be null, because Encoding.GetBytes rejects null. It is stored as Base64 of the
    ''' DPAPI-protected UTF-16 bytes, the reverse of ReadSettings.
    ''' </summary>
    Public Sub SaveSettings()
        _traceSource.TraceInformation("Writing settings from registry")
        Dim key = _settings.Sections("SoveliaConnector").Sections(_modeSectionId)

        key.Settings("Username").Value = Username
        key.Settings("Language").Value = Language
        key.Settings("AuthToken").Value = AuthToken
        key.Settings("Cookies").Value = Cookies
        Dim encodedPassword = Convert.ToBase64String(ProtectedData.Protect(Encoding.Unicode.GetBytes(Password), Nothing, DataProtectionScope.CurrentUser))
        key.Settings("Password").Value = encodedPassword
    End Sub

    ''' <summary>
    ''' Credentials are copied into SecureStrings for the wrapper. The token and cookies passed on
    ''' let the server recognise an existing session. No validator is given, so only the wrapper's
    ''' own hook runs on replies.
    ''' </summary>
    Public Function CreateServices() As SoveliaServicesWrapper
        Dim serverInfo As New SoveliaServerInfo()
        serverInfo.BaseAddress = BaseAddress
        serverInfo.Username = Encryption.ToSecureString(Username)
        serverInfo.Password = Encryption.ToSecureString(Password)
        serverInfo.RequestTimeout = New TimeSpan(0, 0, 30)

        Return New SoveliaServicesWrapper(serverInfo, AuthToken, _cookies, Nothing, _deviceType)
    End Function

    Public Function LogIn() As Boolean

        ' The old wrapper is cleared before CreateServices runs, so AuthToken falls back to the
        ' token read from settings instead of the old wrapper's token.
        If _services IsNot Nothing Then
            _services.Dispose()
            _services = Nothing
        End If

        _services = CreateServices()

        ' A successful ping reuses the session from the stored token and cookies without sending
        ' the password. A full login is tried only when the ping fails.
        If _services.Ping() OrElse _services.LogIn() Then
            DownloadSchemaIfRequired()
            Return True

        Else
            _traceSource.TraceEvent(TraceEventType.Error, 0, "Login to Sovelia failed.")
            Return False

        End If
    End Function

    ''' <summary>
    ''' The username is kept, while the token, cookies and password are blanked and written through
    ''' WriteToRegistry. Language is not written here.
    ''' </summary>
    Public Sub LogOut()
        If _services IsNot Nothing Then
            _services.LogOut()
            _services.Dispose()
            _services = Nothing
        End If

        _traceSource.TraceInformation("Writing settings from registry")
        Dim key = _settings.Sections("SoveliaConnector").Sections(_modeSectionId)

        key.Settings("Username").Value = Username
        key.Settings("AuthToken").Value = String.Empty
        key.Settings("Cookies").Value = String.Empty
        key.Settings("Password").Value = String.Empty

        _settings.WriteToRegistry()
    End Sub

    ''' <summary>
    ''' Requires a wrapper whose LoginResponse is set, which LogIn ensures before calling this
    ''' method.
    ''' </summary>
    Public Sub DownloadSchemaIfRequired()
        ' Check if we need to fetch / update the schema.

        Dim needsNewResources = False
        Dim loginDetails = _services.LoginResponse.Result.Result
        ' A cached schema whose counter differs from the login's SchemaCounter is stale; for
        ' example, cached 41 against server 42 fetches a new schema. Resources are marked for
        ' reload even when that fetch fails.
        If CachedSchema Is Nothing OrElse CachedSchema.ParsedSchema.Counter <> loginDetails.SchemaCounter Then
            _traceSource.TraceInformation("Loading schema from server")
            Dim schema = _services.GetSchema
            If schema Is Nothing Then
                _traceSource.TraceEvent(TraceEventType.Error, 1, "Failed to load schema from server")
            Else
                CachedSchema = schema
                CachedSchema.PersistSchemaTo(Path.Combine(_cacheFolder, "schema.json"))
            End If
            needsNewResources = True
        End If

        If String.IsNullOrEmpty(Language) OrElse
           Language <> loginDetails.Language Then
            needsNewResources = True
        End If

        ' Resources reload when they are missing, when the schema was refetched, or when the
        ' stored language is empty or differs from the user's language on the server.
        If CachedResources Is Nothing OrElse needsNewResources Then

            ' The server's language wins over the stored one. If the server gives none, the first
            ' language it lists is used, and an empty list throws.
            Language = loginDetails.Language

            If String.IsNullOrEmpty(Language) Then
                Dim language1 = _services.GetLanguages().Languages.FirstOrDefault()
                If language1 Is Nothing Then
                    Throw New Exception("User language is not set and no languages are in the serveravailable.")
                End If
                _traceSource.TraceEvent(TraceEventType.Error, 2, "Login details contain no language, falling back to {0}", language1.Name)
                Language = language1.Name
            End If
            ' Runs before the download, so the chosen language and the current token are set in
            ' the settings even if the resource fetch fails.
            SaveSettings()

            _traceSource.TraceInformation("Loading {0} resouces from the server", Language)
            Dim resources = _services.GetResources(Language)
            ' On failure, the previous CachedResources and resources.json are left unchanged.
            If resources IsNot Nothing Then
                CachedResources = resources
                CachedResources.PersistResourcesTo(Path.Combine(_cacheFolder, "resources.json"))
            End If
        End If

    End Sub
#End Region


End Class
