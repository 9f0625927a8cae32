' Drives license activation and release against an activation server and reports progress for data
' binding. Init, or the two-argument constructor, builds the License from an ActivationContext.
' Activate then gets an auth token and requests activation to obtain a file token. It polls the
' file status until the success code arrives or the timeout passes, then downloads the file
' content and writes the license file. Status and State raise PropertyChanged, and Status also
' pushes each change to the optional StatusListener, so a UI can follow the polling loop.
Imports System
Imports System.Text
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library

Public Class ActivationController
    Implements INotifyPropertyChanged


    Private _state As ActivationState

    Public Property Settings As ActivationControllerSettings


    ''' <summary>
    ''' Forwards to License.IsValid, so it needs Init to have run first; it has no setter of its
    ''' own, which is why Init and UpdateState raise its change notification by name.
    ''' </summary>
    Public ReadOnly Property IsLicenseValid As Boolean
        Get
            Return License.IsValid
        End Get
    End Property


    Public Property StatusListener As IActionControllerStatusListener


    Private _status As String
    Public Property Status() As String
        Get
            Return _status
        End Get

        Set
            ' An equal string is ignored, so neither the listener nor PropertyChanged fires for a
            ' repeated message; when it does change, the listener is told before bound views are.
            If _status = Value Then
                Return
            End If
            _status = Value
            If StatusListener IsNot Nothing Then
                StatusListener.OnStatusChanged(Me)
            End If
            OnPropertyChanged()
        End Set
    End Property


    Public Property State() As ActivationState
        Get
            Return _state
        End Get

        Set(ByVal value As ActivationState)
            If _state = value Then
                Return
            End If
            _state = value
            OnPropertyChanged()
            ' IsBusy is computed from State, so its change is raised by name here; without this,
            ' bound views would miss transitions into and out of Busy.
            OnPropertyChanged("IsBusy")
        End Set
    End Property

    Private _license As License
    Public ReadOnly Property License As License
        Get
            Return _license
        End Get
    End Property


    ' Implements INotifyPropertyChanged. 
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged


    Public ReadOnly Property IsBusy As Boolean
        Get
            Return State = ActivationState.Busy
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the license at once, as Init does, and keeps the given settings.
    ''' </summary>
    Public Sub New(settings As ActivationControllerSettings, context As SolbeLia.Interfaces.Security.ActivationContext)
        If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))
        ' Init must run before the settings are stored, because Init replaces Settings with
        ' defaults and would otherwise overwrite the caller's object.
        Init(context)
        Me.Settings = settings
    End Sub

    Public Sub Init(context As SolbeLia.Interfaces.Security.ActivationContext)
        Using New TraceCategory
            If context Is Nothing Then
                Throw New ArgumentNullException(NameOf(context))
            End If
            Settings = New ActivationControllerSettings
            ' Makes the server address end in a slash, so an address ending in /api becomes /api/;
            ' an address that already ends in a slash is left as it is.
            If Not context.ActivationServer.BaseAddress.AbsoluteUri.EndsWith("/") Then context.ActivationServer.BaseAddress = New Uri(context.ActivationServer.BaseAddress.AbsoluteUri & "/")
            Trace.TraceInformation("Activation context settings:")
            Trace.WriteLine(Settings)
            Trace.TraceInformation("Activation context:")
            Trace.WriteLine(context)
            Trace.TraceInformation("Create new License...")
            ' A new License replaces any earlier one, and IsLicenseValid is announced because the
            ' object it reads from has just changed.
            _license = New License(context)
            OnPropertyChanged("IsLicenseValid")
        End Using

    End Sub

    Private _DelayExecution As Boolean


    Public Property DelayExecution As Boolean
        Get
            Return _DelayExecution
        End Get
        Set(ByVal Value As Boolean)
            _DelayExecution = Value
        End Set
    End Property
    Private Sub DebugDelay()
        ' Reads Settings.DelayExecution rather than the controller's own DelayExecution property;
        ' when it is on, each call adds ExecutionDelay milliseconds, 300 by default.
        If Settings.DelayExecution Then
            Threading.Thread.Sleep(Settings.ExecutionDelay)
        End If
    End Sub
    Private Function IsTimeout(time As DateTime) As Boolean
        ' Compares wall-clock milliseconds elapsed since the given time against Settings.Timeout;
        ' for example, a start 10.2 s ago with the default 10000 gives True.
        Return (DateTime.Now - time).TotalMilliseconds > Settings.Timeout
    End Function


    ''' <summary>
    ''' Blocks the calling thread for the whole sequence through Thread.Sleep, so a caller wanting a
    ''' responsive UI must run it off the UI thread.
    ''' </summary>
    Public Sub Activate()
        Using New TraceCategory
            'Step 1. Get authorization token
            Dim authToken = _license.GetAuthToken()
            'Step 2. Activate license file
            Dim fileToken As String
            ' Failures already of type LicenseActivationFailedException pass through unchanged.
            ' Anything else is wrapped in one with code -1, a message naming the original type,
            ' and the original kept as the inner exception.
            Try
                fileToken = _license.Activate(authToken)
            Catch ex As LicenseActivationFailedException
                Throw ex
            Catch ex As Exception
                Dim errMsg As New StringBuilder
                errMsg.AppendFormat("Unknown exception when activating license: {0}", ex.GetType.Name)
                errMsg.AppendLine()
                errMsg.Append(ex.Message)
                Throw New LicenseActivationFailedException(-1, errMsg.ToString, "", ex)
            End Try

            'Step 3. Get File activation status
            Dim startTime = DateTime.Now
            Dim code As Integer = -1
            Dim i As Integer = 0
            ' The loop always queries at least once and sleeps the query interval before each
            ' call. With the defaults of 100 ms and 10000 ms, that allows roughly 100 queries at
            ' most, and fewer in practice because each call's own time also counts.
            Do
                i += 1
                code = -1
                Status = $"Querying file status {i}..."
                Threading.Thread.Sleep(Settings.LicenseStatusQueryInterval)

                ' A status-specific failure passes through as is, and any other error becomes
                ' LicenseActivationFailedException; either way the loop ends at once instead of
                ' retrying.
                Try
                    code = _license.GetFileStatus(authToken, fileToken)
                Catch ex As LicenseFileStatusFailedException
                    Throw ex
                Catch ex As Exception
                    Dim errMsg As New StringBuilder
                    errMsg.AppendFormat("Unknwon exception when querying license file status: {0}", ex.GetType.Name)
                    errMsg.AppendLine()
                    errMsg.Append(ex.Message)
                    Throw New LicenseActivationFailedException(-1, errMsg.ToString, "", ex)
                End Try
                DebugDelay()
            Loop While code <> Settings.LicenseStatusSuccessCode AndAlso Not IsTimeout(startTime)

            ' The loop exits on success or on timeout, and this check tells the two apart; a
            ' timeout throws ActivationException carrying the last code received.
            If code = Settings.LicenseStatusSuccessCode Then
                Status = $"Downloading license file content..."
                Dim file As String = String.Empty
                ' Download and file-creation errors of any type are wrapped in
                ' ActivationException, with the failing step named in the message.
                Try
                    DebugDelay()
                    file = _license.GetFileContent(authToken, fileToken)
                Catch ex As Exception
                    Throw New ActivationException("Failed to download license file: " & ex.Message, ex)
                End Try
                Status = $"Creating license file..."
                Try
                    DebugDelay()
                    _license.CreateLicenseFile(file)
                Catch ex As Exception
                    Throw New ActivationException("Failed to create license file: " & ex.Message, ex)
                End Try
            Else
                Throw New ActivationException($"Failed to get license file status. Last code: {code}.")
            End If
            Status = $"License activated successfully."
        End Using

    End Sub

    ''' <summary>
    ''' Maps the license's validity onto State as either Activated or Deactivated, and re-announces
    ''' IsLicenseValid because that property cannot raise its own change.
    ''' </summary>
    Private Sub UpdateState()
        If _license.IsValid Then
            State = ActivationState.Activated
        Else
            State = ActivationState.Deactivated
        End If
        OnPropertyChanged("IsLicenseValid")
    End Sub

    ''' <summary>
    ''' Gets a fresh auth token and deactivates with it. Exceptions other than
    ''' LicenseActivationFailedException are wrapped into one with code -1, as Activate does.
    ''' </summary>
    Public Sub Release()
        ' Requesting for authorization token.
        Dim authToken = _license.GetAuthToken()

        Try
            _license.Deactivate(authToken)
        Catch ex As LicenseActivationFailedException
            Throw ex
        Catch ex As Exception
            Dim errMsg As New StringBuilder
            errMsg.AppendFormat("Unknwon exception when activating license: {0}", ex.GetType.Name)
            errMsg.AppendLine()
            errMsg.Append(ex.Message)
            Throw New LicenseActivationFailedException(-1, errMsg.ToString, "", ex)
        End Try
    End Sub

    Private Function GetWorksStation() As WorksStationInfo
        Dim machine As New WorksStationInfo
        machine.Name = Environment.MachineName
        machine.HostId = Guid.NewGuid.ToString
        machine.LicenseDirectory = ""
        machine.LicenseFileName = "License.lic"
        Throw New NotImplementedException("License directory missing")
    End Function

    Private Function GetProduct() As ProductInfo

        Dim product As New ProductInfo
        Return product
    End Function

    Private Function GetLicenseType() As LicenseTypeInfo

        Return New LicenseTypeInfo() With {.Name = "Single"}

    End Function


    Private Function GetActivationServer() As ActivationServerInfo

        Dim sv As New ActivationServerInfo
        Return sv
    End Function

    Private Function GetVersion() As ProductVersionInfo

        Return New ProductVersionInfo

    End Function

    ' This method is called by the Set accessor of each property. 
    ' The CallerMemberName attribute that is applied to the optional propertyName 
    ' parameter causes the property name of the caller to be substituted as an argument. 
    Protected Sub OnPropertyChanged(<CallerMemberName> Optional propertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub


End Class
