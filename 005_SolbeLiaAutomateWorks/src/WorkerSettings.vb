' Gives typed access to the worker's persisted configuration, held as string values in the
' "Worker" and "General" sections of the RegistrySettings base. Each property reads or writes one
' named setting on every access, and this class caches nothing. Getters turn missing or empty text
' into defaults: 5000 ms for the request timeout, Guid.Empty for the GUID, an empty SecureString
' for the password, and a fixed True or False for each flag. Booleans are written with the
' invariant culture so they read back with Convert.ToBoolean or Boolean.TryParse, and the password
' is stored only in encrypted form.
Imports System.Globalization
Imports System.Security

Public Class WorkerSettings
    Inherits RegistrySettings
    Public Property RequestTimeout As TimeSpan
        Get
            Dim _requestTimeout As Integer = 5000
            If Integer.TryParse(Me.Sections("Worker").Settings("RequestTimeout").Value, _requestTimeout) = False Then
                ' Integer.TryParse sets the variable to 0 on failure, so the default is assigned
                ' again and written back; reading this property can therefore change the stored
                ' setting, e.g. "abc" becomes "5000".
                _requestTimeout = 5000
                Me.Sections("Worker").Settings("RequestTimeout").Value = _requestTimeout.ToString
            End If
            ' The stored number is milliseconds, so "30000" gives a 30-second timeout.
            Return TimeSpan.FromMilliseconds(_requestTimeout)
        End Get

        Set(value As TimeSpan)
            ' Written as TotalMilliseconds in the current culture; a whole value such as 30 s is
            ' stored as "30000", while 2.5005 s gives "2500.5", which the getter's
            ' Integer.TryParse rejects and replaces with 5000.
            Me.Sections("Worker").Settings("RequestTimeout").Value = value.TotalMilliseconds.ToString
        End Set
    End Property

    Public Property AWServerUrl As String
        Get
            ' No default is applied here, unlike the flag properties.
            Return Me.Sections("Worker").Settings("AWServerUrl").Value
        End Get
        Set(value As String)
            Me.Sections("Worker").Settings("AWServerUrl").Value = value
        End Set
    End Property

    Public Property WorkerGUID As Guid
        Get
            ' Missing or malformed text yields Guid.Empty, and unlike RequestTimeout nothing is
            ' written back.
            Dim id As Guid = Guid.Empty
            Guid.TryParse(Me.Sections("Worker").Settings("GUID").Value, id)
            Return id
        End Get
        Set(value As Guid)
            ' Stored in the default "D" format, which Guid.TryParse reads back.
            Me.Sections("Worker").Settings("GUID").Value = value.ToString
        End Set
    End Property
    Public Property WorkerRootDirectoryName As String
        Get
            Return Me.Sections("Worker").Settings("WorkerRootDirectoryName").Value
        End Get
        Set(value As String)
            Me.Sections("Worker").Settings("WorkerRootDirectoryName").Value = value
        End Set

    End Property
    Public Property WorkerName As String
        Get
            Return Me.Sections("Worker").Settings("WorkerName").Value
        End Get
        Set(value As String)
            Me.Sections("Worker").Settings("WorkerName").Value = value
        End Set
    End Property
    Public Property WorkerOrganizationName As String
        Get
            Return Me.Sections("Worker").Settings("WorkerOrganizationName").Value
        End Get
        Set(value As String)
            Me.Sections("Worker").Settings("WorkerOrganizationName").Value = value
        End Set
    End Property
    Public Property WorkerOrganizationUuid As String
        Get
            Return Me.Sections("Worker").Settings("WorkerOrganizationUuid").Value
        End Get
        Set(value As String)
            Me.Sections("Worker").Settings("WorkerOrganizationUuid").Value = value
        End Set
    End Property

    Public Property UserName As String
        Get
            ' Stored as plain text, unlike Password; Logout in LoggedInUserPresenter sets it to an
            ' empty string.
            Return Me.Sections("Worker").Settings("UserName").Value
        End Get
        Set(value As String)
            Me.Sections("Worker").Settings("UserName").Value = value
        End Set
    End Property

    Public Property Password As SecureString
        Get
            ' An empty stored value skips decryption and returns a new empty SecureString.
            Dim value As String = Me.Sections("Worker").Settings("Password").Value
            If String.IsNullOrEmpty(value) Then
                Return New SecureString
            Else
                Return Library.Encryption.DecryptSecureString(value)
            End If
        End Get
        Set(value As SecureString)
            ' Nothing and zero-length values are both stored as an empty string, so they read back
            ' as an empty SecureString and never reach the encryption.
            If value Is Nothing OrElse value.Length = 0 Then
                Me.Sections("Worker").Settings("Password").Value = String.Empty
            Else
                Me.Sections("Worker").Settings("Password").Value = Library.Encryption.EncryptSecureString(value)
            End If
        End Set
    End Property

    Public Property RememberCredentials As Boolean
        Get
            Dim _rememberCredentials As Boolean = False
            Dim strRemeberMe As String = Me.Sections("Worker").Settings("RememberCredentials").Value
            If Not String.IsNullOrEmpty(strRemeberMe) Then
                ' Text that is not a Boolean, such as "yes", makes Boolean.TryParse fail and set
                ' the result to False, so this flag never throws on read.
                Boolean.TryParse(strRemeberMe, _rememberCredentials)
            End If
            Return _rememberCredentials
        End Get
        Set(value As Boolean)
            ' Written as "True" or "False", which Boolean.TryParse accepts regardless of case.
            Me.Sections("Worker").Settings("RememberCredentials").Value = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property CleanUpExcelProcesses As Boolean
        Get
            Dim _cleanUpExcelProcesses As Boolean
            ' This and the following flags live in the "General" section, not "Worker".
            Dim value As String = Me.Sections("General").Settings("CleanUpExcelProcesses").Value
            ' Empty or missing text means True; any other text must be "True" or "False"
            ' (case-insensitive, surrounding spaces allowed), otherwise Convert.ToBoolean throws
            ' FormatException.
            If String.IsNullOrEmpty(value) Then
                _cleanUpExcelProcesses = True
            Else
                _cleanUpExcelProcesses = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _cleanUpExcelProcesses
        End Get
        Set(value As Boolean)
            ' Convert.ToString of a Boolean gives "True" or "False", matching what the getter
            ' parses.
            Me.Sections("General").Settings("CleanUpExcelProcesses").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property DoCleanUpOnStart As Boolean
        Get
            Dim _doCleanUpOnStart As Boolean
            Dim value As String = Me.Sections("General").Settings("DoCleanUpOnStart").Value
            ' Unset gives True, like CleanUpExcelProcesses.
            If String.IsNullOrEmpty(value) Then
                _doCleanUpOnStart = True
            Else
                _doCleanUpOnStart = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _doCleanUpOnStart
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("DoCleanUpOnStart").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property DoCleanUpOnEnd As Boolean
        Get
            Dim _doCleanUpOnEnd As Boolean
            Dim value As String = Me.Sections("General").Settings("DoCleanUpOnEnd").Value
            ' Unset gives True, like DoCleanUpOnStart.
            If String.IsNullOrEmpty(value) Then
                _doCleanUpOnEnd = True
            Else
                _doCleanUpOnEnd = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _doCleanUpOnEnd
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("DoCleanUpOnEnd").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property StartSolidWorksAutomatically As Boolean
        Get
            Dim _startSolidWorksAutomatically As Boolean
            Dim value As String = Me.Sections("General").Settings("StartSolidWorksAutomatically").Value
            ' Unset gives True.
            If String.IsNullOrEmpty(value) Then
                _startSolidWorksAutomatically = True
            Else
                _startSolidWorksAutomatically = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _startSolidWorksAutomatically
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("StartSolidWorksAutomatically").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property StartWorkerAutomatically As Boolean
        Get
            Dim _startWorkerAutomatically As Boolean
            Dim value As String = Me.Sections("General").Settings("StartWorkerAutomatically").Value
            ' Unlike the cleanup and SolidWorks flags, an unset value gives False.
            If String.IsNullOrEmpty(value) Then
                _startWorkerAutomatically = False
            Else
                _startWorkerAutomatically = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _startWorkerAutomatically
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("StartWorkerAutomatically").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property ShutDownSolidWorksAutomatically As Boolean
        Get
            Dim _shutDownSolidWorksAutomatically As Boolean
            Dim value As String = Me.Sections("General").Settings("ShutDownSolidWorksAutomatically").Value
            ' Unset gives True.
            If String.IsNullOrEmpty(value) Then
                _shutDownSolidWorksAutomatically = True
            Else
                _shutDownSolidWorksAutomatically = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _shutDownSolidWorksAutomatically
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("ShutDownSolidWorksAutomatically").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property LaunchApplicationOnWindowsStartup As Boolean
        Get
            Dim LaunchApplicationOnStartup As Boolean
            Dim value As String = Me.Sections("General").Settings("LaunchApplicationOnWindowsStartup").Value
            ' Unset gives False.
            If String.IsNullOrEmpty(value) Then
                LaunchApplicationOnStartup = False
            Else
                LaunchApplicationOnStartup = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return LaunchApplicationOnStartup
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("LaunchApplicationOnWindowsStartup").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    Public Property DisableAddins As Boolean
        Get
            Dim _disableAddins As Boolean
            Dim value As String = Me.Sections("General").Settings("DisableAddins").Value
            ' Unset gives True.
            If String.IsNullOrEmpty(value) Then
                _disableAddins = True
            Else
                _disableAddins = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _disableAddins
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("DisableAddins").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property

    ''' <summary>
    ''' Overrides the base-class property, so code holding a RegistrySettings reference reads this
    ''' "General" value; unset gives False.
    ''' </summary>
    Public Overrides Property UpdateExcelStatusColumn As Boolean
        Get
            Dim _updateExcelStatusColumn As Boolean
            Dim value As String = Me.Sections("General").Settings("UpdateExcelStatusColumn").Value
            If String.IsNullOrEmpty(value) Then
                _updateExcelStatusColumn = False
            Else
                _updateExcelStatusColumn = Convert.ToBoolean(value, CultureInfo.InvariantCulture)
            End If
            Return _updateExcelStatusColumn
        End Get
        Set(value As Boolean)
            Me.Sections("General").Settings("UpdateExcelStatusColumn").Value = Convert.ToString(value, CultureInfo.InvariantCulture)
        End Set
    End Property



End Class
