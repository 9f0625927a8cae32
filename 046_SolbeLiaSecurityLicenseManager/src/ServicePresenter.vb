' Backs a WPF window that manages a license-server service and a license-refresh service, the
' license file directory and the activation keys kept there. The constructor settles the license
' directory through the machine-level RLM_LICENSE environment variable, builds the command objects
' and a LicenseFileController, and loads keys and products once. After Initialize starts it, a 500
' ms timer polls both services by display name and refreshes command states, status messages and
' available products when a status changes. Start and stop requests run on worker threads, and any
' work that touches bound state is marshalled to the Dispatcher through CheckAccess. Port, refresh
' and activation settings are persisted either to application settings or to values under a shared
' registry subkey.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.ServiceProcess
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports SolbeLia
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Security.ServiceManager.LicenseController
Imports Microsoft.Win32
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Security
Imports SolbeLia.Security.Licenses
Imports SolbeLia.Security.Common
Imports System.IO

''' <summary>
''' Represents the service manager presenter
''' </summary>
Public Class ServicePresenter
    Inherits SolbeLia.Library.PresenterBase

    ''' <summary>
    ''' Created once in the constructor and shared by activation, release, port changes and host id
    ''' lookup; its KeyAdded and KeyRemoved events drive _keyWrappers.
    ''' </summary>
    Private _licenseFileController As LicenseFileController

    ''' <summary>
    ''' Mirrors the *.LIC file names found in the license file directory, one presenter per file;
    ''' DoUpdateActivationKeys keeps it in sync.
    ''' </summary>
    Private WithEvents _activationKeys As New ActivationKeyPresenterCollection

    ''' <summary>
    ''' Filled only from the controller's KeyAdded and KeyRemoved events, always on the Dispatcher
    ''' thread; the first item supplies CurrentServerPort and CurrentISVPort.
    ''' </summary>
    <CLSCompliant(False)>
    Private _keyWrappers As New ObservableCollection(Of LicenseFileWrapper)

    ''' <summary>
    ''' Compared by reference in the setter, so assigning an equal but distinct object still raises
    ''' PropertyChanged.
    ''' </summary>
    Private _selectedActivationKey As Object

    ''' <summary>
    ''' Both ports are loaded from application settings in the constructor and written back on every
    ''' set.
    ''' </summary>
    Private _serverPort As Integer
    Private _isvPort As Integer

    Private Const REFRESH_SERVICE_SUBKEY_NAME As String = "SOFTWARE\GarneRia Software\Network License Manager"

    ''' <summary>
    ''' Persisted through My.Settings, with no registry value behind it.
    ''' </summary>
    Private _controlRefreshService As Boolean

    Private _availableProducts As IProductInfo()

    Private _canEditSettings As Boolean
    ''' <summary>
    ''' Set to True by UserMadeChanges; nothing in this class resets it apart from the public
    ''' setter.
    ''' </summary>
    Private _hasChangesInSettings As Boolean = False
    Private _startExplorerCommand As StartExplorerCommand

    ''' <summary>
    ''' Declared WithEvents, so the Handles clause on _broseForLicenseFileDirectory_Executed
    ''' attaches to whatever command object is assigned here.
    ''' </summary>
    Private WithEvents _broseForLicenseFileDirectory As BrowseForDirectoryCommand

    Private _showAboutDialog As ShowAboutDialogCommand


    Private _applyCommand As ApplyCommand
    Private _closeCommand As CloseCommand
    Private _activateCommand As ActivateLicenseCommand

    Private _startRLMServiceCommand As New StartRLMServiceCommand(Me)
    Private _stopRLMServiceCommand As New StopRLMServiceCommand(Me)

    Private _startRefreshServiceCommand As New StartRefreshServiceCommand(Me)
    Private _stopRefreshServiceCommand As New StopRefreshServiceCommand(Me)

    Private _browseToServerAdministration As BrowseToServerAdministrationCommand

    Private _showHelp As ShowHelpCommand

    ''' <summary>
    ''' Replaced in the constructor by a 500 ms timer; because the field is WithEvents, TimerElapsed
    ''' is re-attached to the new instance when it is assigned.
    ''' </summary>
    Private WithEvents _timer As New Timers.Timer

    Private _rlmServiceMessage As String
    Private _refreshServiceMessage As String

    Private _isRlmServiceRunning As Boolean

    ''' <summary>
    ''' Written verbatim into the options file as "TIMEOUTALL 3600".
    ''' </summary>
    Private Const _timeout As Integer = 3600

    ''' <summary>
    ''' Both names are compared against ServiceController.DisplayName in FindServiceByName, so they
    ''' must match the display names, not the service keys.
    ''' </summary>
    Private _rlmServiceName As String = "GarneRia Software Network License Manager"
    Private _refreshServiceName As String = "SolbeLia License Refresh Service"

    Private _licenseFileControllerStatus As String

    ''' <summary>
    ''' Null until the first timer tick records a status, which keeps that first tick from counting
    ''' as a status change.
    ''' </summary>
    Private _previousRlmStatus As ServiceControllerStatus?
    Private _previousRefreshStatus As ServiceControllerStatus?

    <CLSCompliant(False)>
    Public ReadOnly Property LicenseFileController As LicenseFileController
        Get
            Return _licenseFileController
        End Get
    End Property

    ''' <summary>
    ''' The order matters: the directory must exist before UpdateActivationKeys calls
    ''' Directory.GetFiles on it, and the controller must be created before its events are hooked up
    ''' and Init is called.
    ''' </summary>
    Public Sub New()

        ' The interval is in milliseconds; the timer does not run until Initialize calls Start.
        _timer = New System.Timers.Timer(500)

        ' The command is typed as BrowseForDirectoryCommand but created as
        ' ChangeLicenseDirectoryCommand, so its Header and ToolTip are set through a cast to
        ' CommandPresenterBase below.
        _broseForLicenseFileDirectory = New ChangeLicenseDirectoryCommand(Nothing)
        _serverPort = My.Settings.ServerPort
        _isvPort = My.Settings.ISVPort
        _controlRefreshService = My.Settings.ControlRefreshService

        ' update environment
        ' ------------------
        Dim licenseDirectoryEnvironmentVariable As String =
                System.Environment.GetEnvironmentVariable("RLM_LICENSE", EnvironmentVariableTarget.Machine)

        ' When the machine variable is missing or empty, a default folder under
        ' CommonApplicationData is built and written back at Machine scope, so later runs find the
        ' same directory.
        If String.IsNullOrEmpty(licenseDirectoryEnvironmentVariable) Then
            Dim appData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            licenseDirectoryEnvironmentVariable = String.Format(appData + "\GarneRia Software\LicenseManager\Licenses")
            Environment.SetEnvironmentVariable("RLM_LICENSE", licenseDirectoryEnvironmentVariable,
                                               EnvironmentVariableTarget.Machine)

        End If

        ' Creates the directory, parent folders included, when it is absent; any existing contents
        ' are left alone.
        Dim licenseDirectory = New DirectoryInfo(licenseDirectoryEnvironmentVariable)
        If Not licenseDirectory.Exists Then
            licenseDirectory.Create()
        End If

        ' From here on, LicenseFileDirectoryName reads this command's value rather than the
        ' environment variable.
        _broseForLicenseFileDirectory.SelectedDirectoryName = licenseDirectoryEnvironmentVariable

        CType(_broseForLicenseFileDirectory, CommandPresenterBase).Header = "Change..."
        CType(_broseForLicenseFileDirectory, CommandPresenterBase).ToolTip = "Change License File Directory"

        _applyCommand = New ApplyCommand(Me)
        _closeCommand = New CloseCommand(Me)
        _activateCommand = New ActivateLicenseCommand(Me)
        _startExplorerCommand = New StartExplorerCommand(Me)
        _showAboutDialog = New ShowAboutDialogCommand(Me)

        _browseToServerAdministration = New BrowseToServerAdministrationCommand(Me)

        _showHelp = New ShowHelpCommand(Me)

        ' ActivateForDays and ActivationServerUrl are read from the registry once at this point,
        ' so later changes to them do not reach this controller instance.
        _licenseFileController = New SolbeLia.Security.ServiceManager.LicenseController.LicenseFileController(
            ActivateForDays, ActivationServerUrl)
        ' These handlers may be called from any thread and marshal to the Dispatcher themselves.
        AddHandler _licenseFileController.KeyAdded, AddressOf KeyAdded
        AddHandler _licenseFileController.KeyRemoved, AddressOf KeyRemoved


        ' Initialises the controller with an empty activation key, the same
        ' CreateActivationContext-then-Init pattern that ActivateLicenseKey and ReleaseLicenseKey
        ' follow with a real key.
        Dim context = _licenseFileController.CreateActivationContext("", True)
        _licenseFileController.Init(context)

        ' Both calls run on the constructing thread; UpdateActivationKeys runs synchronously there
        ' when CheckAccess is true.
        UpdateAvailableLicenses()
        UpdateActivationKeys()

    End Sub

    ''' <summary>
    ''' ObservableCollection changes must happen on the Dispatcher thread for bindings, so
    ''' off-thread events queue the Add with BeginInvoke; the item shows up only after the
    ''' Dispatcher processes it.
    ''' </summary>
    Private Sub KeyAdded(ByVal sender As LicenseFileController, ByVal key As LicenseFileWrapper)
        Dim addKey = Sub() _keyWrappers.Add(key)
        If Me.CheckAccess Then

            addKey.Invoke()
        Else
            Me.Dispatcher.BeginInvoke(addKey)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors KeyAdded; a queued Remove of a wrapper that is no longer in the collection does
    ''' nothing.
    ''' </summary>
    Private Sub KeyRemoved(ByVal sender As LicenseFileController, ByVal key As LicenseFileWrapper)
        Dim removeKey = Sub() _keyWrappers.Remove(key)
        If Me.CheckAccess Then

            removeKey.Invoke()
        Else
            Me.Dispatcher.BeginInvoke(removeKey)
        End If
    End Sub

    Public ReadOnly Property ActivationKeys As ActivationKeyPresenterCollection
        Get
            Return _activationKeys
        End Get
    End Property

    ''' <summary>
    ''' KeyWrappers and LicenseFileWrappers return the same collection instance, so a change through
    ''' either is seen through both.
    ''' </summary>
    <CLSCompliant(False)>
    Public ReadOnly Property KeyWrappers As ObservableCollection(Of LicenseFileWrapper)
        Get
            Return _keyWrappers
        End Get
    End Property

    <CLSCompliant(False)>
    Public ReadOnly Property LicenseFileWrappers As ObservableCollection(Of LicenseFileWrapper)
        Get
            Return _keyWrappers
        End Get
    End Property

    Public Property SelectedActivationKey As Object
        Get
            Return _selectedActivationKey
        End Get
        Set
            ' Guarding on reference inequality keeps PropertyChanged from firing when the same
            ' object is reselected.
            If _selectedActivationKey IsNot Value Then
                _selectedActivationKey = Value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedActivationKey)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the desired port number of the license server.
    ''' This will be '0' when using dynamic server ports.
    ''' </summary>
    ''' <value>The port number.</value>
    Public Property ServerPort As Integer
        Get
            Return _serverPort
        End Get

        Set

            ' Each assignment saves settings to disk immediately and raises no PropertyChanged.
            _serverPort = Value
            My.Settings.ServerPort = _serverPort
            My.Settings.Save()
        End Set
    End Property

    ''' <summary>
    ''' Reflects _keyWrappers, whose updates may still be queued on the Dispatcher right after a
    ''' KeyAdded or KeyRemoved event.
    ''' </summary>
    Public ReadOnly Property HasActivations As Boolean
        Get
            Return _keyWrappers.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the server port from the current activation if one exists;
    ''' otherwise, returns the value in the ServerPort persisted setting.
    ''' </summary>
    ''' <value>The current server port.</value>
    Public ReadOnly Property CurrentServerPort As Integer
        Get
            ' For example, with one wrapper whose settings hold port 5053 this returns 5053 even
            ' when the stored ServerPort setting is 0; only the first wrapper is consulted.
            If _keyWrappers.Count > 0 Then
                Return _keyWrappers.First.Settings.ServerPort
            Else
                Return _serverPort
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the ISV port from the current activation if one exists;
    ''' otherwise, returns the value in the ISVPort persisted setting.
    ''' </summary>
    ''' <value>The current server port.</value>
    Public ReadOnly Property CurrentISVPort As Integer
        Get
            ' Same rule as CurrentServerPort, applied to the ISV port.
            If _keyWrappers.Count > 0 Then
                Return _keyWrappers.First.Settings.ISVPort
            Else
                Return _isvPort
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the desired port number of the ISV process.
    ''' This will be '0' when using dynamic server ports.
    ''' </summary>
    ''' <value>The port number.</value>
    Public Property ISVPort As Integer
        Get
            Return _isvPort
        End Get

        Set

            ' Like ServerPort, it saves to settings on every assignment and raises no change
            ' notification.
            _isvPort = Value
            My.Settings.ISVPort = _isvPort
            My.Settings.Save()
        End Set
    End Property

    ' HKEY_LOCAL_MACHINE\SOFTWARE\GarneRia Software\Network License Manager\RefreshInterval


    ''' <summary> Gets or sets the license refresh interval in minutes. </summary>
    ''' <value> The license refresh interval in minutes. </value>
    Public Property LicenseRefreshInterval As Integer
        Get
            ' The default of 60 is returned when the key or value is missing, blank, or when any
            ' exception occurs while reading.
            Dim result As Integer = 60
            Dim regKey As RegistryKey = Nothing

            Try

                regKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, False)

                Dim value As String = RegistryHelper.ReadRegistryValue(regKey, "RefreshInterval", False)
                If Not String.IsNullOrWhiteSpace(value) Then
                    ' TryParse writes 0 to result when parsing fails, so a stored value such as
                    ' "abc" yields 0 rather than the default 60.
                    Integer.TryParse(value, result)
                End If

                regKey.Close()

            Catch ex As Exception

            End Try

            Return result
        End Get

        Set

            Try
                Dim regKey As RegistryKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, True)
                RegistryHelper.WriteRegistryValue(regKey, "RefreshInterval", Value.ToString())

            Catch ex As Exception

            End Try


        End Set
    End Property


    ''' <summary> Gets or sets the number of days to/for which a license is activated. </summary>
    ''' <value> The number of days to/for which a license is activated. </value>
    Public Property ActivateForDays As Integer
        Get
            ' The default of 30 applies to a missing or blank value or a read exception; as in
            ' LicenseRefreshInterval, a non-numeric stored value makes TryParse leave 0.
            Dim result As Integer = 30
            Dim regKey As RegistryKey = Nothing

            Try

                regKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, False)

                Dim value As String = RegistryHelper.ReadRegistryValue(regKey, "ActivateForDays", False)
                If Not String.IsNullOrWhiteSpace(value) Then
                    Integer.TryParse(value, result)
                End If

                regKey.Close()

            Catch ex As Exception

            End Try

            Return result
        End Get

        Set

            Try

                Dim regKey As RegistryKey = Library.RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, True)
                Library.RegistryHelper.WriteRegistryValue(regKey, "ActivateForDays", Value.ToString())

            Catch ex As Exception

            End Try

        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the server url.
    ''' </summary>
    ''' <value>The server url.</value>
    Public Property ActivationServerUrl As String
        Get
            ' An empty string is returned when the value is missing, blank or unreadable; the
            ' controller gets this value only once, in the constructor.
            Dim result As String = ""
            Dim regKey As RegistryKey = Nothing

            Try

                regKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, False)

                Dim value As String = RegistryHelper.ReadRegistryValue(regKey, "ActivationServerUrl", False)
                If Not String.IsNullOrWhiteSpace(value) Then
                    result = value
                End If

                regKey.Close()

            Catch ex As Exception

            End Try

            Return result
        End Get

        Set

            Try

                Dim regKey As RegistryKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, True)
                RegistryHelper.WriteRegistryValue(regKey, "ActivationServerUrl", Value)

            Catch ex As Exception

            End Try
        End Set
    End Property


    ''' <summary>Gets or sets a value indicating whether logging is enabled for the refresh service.</summary>
    ''' <value>The value indicating whether logging is enabled for the refresh service.</value>
    Public Property IsRefreshLogEnabled As Boolean
        Get
            ' Boolean.TryParse accepts "True" or "False" in any letter case; any other text, or a
            ' read failure, yields False.
            Dim result As Boolean = False
            Dim regKey As RegistryKey = Nothing

            Try

                regKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, False)

                Dim value As String = RegistryHelper.ReadRegistryValue(regKey, "Logging", False)
                If Not String.IsNullOrWhiteSpace(value) Then
                    Boolean.TryParse(value, result)
                End If

                regKey.Close()

            Catch ex As Exception

            End Try

            Return result
        End Get

        Set
            ' Writes "True" or "False" with the invariant culture, which the getter's
            ' Boolean.TryParse reads back.
            Dim regKey As RegistryKey = RegistryHelper.GetRegistryKey(REFRESH_SERVICE_SUBKEY_NAME, Registry.LocalMachine, True)
            RegistryHelper.WriteRegistryValue(regKey, "Logging", Value.ToString(CultureInfo.InvariantCulture))
        End Set
    End Property


    ''' <summary>Gets or sets a value indicating whether to control whether the refresh service is controlled by the license manager.
    ''' </summary>
    ''' <value>A value indicating whether to control whether the refresh service is controlled by the license manager.</value>
    Public Property ControlRefreshService As Boolean
        Get
            Return _controlRefreshService
        End Get

        Set

            ' Settings are saved and PropertyChanged is raised only when the value actually
            ' changes.
            If Value <> _controlRefreshService Then

                _controlRefreshService = Value
                My.Settings.ControlRefreshService = _controlRefreshService
                My.Settings.Save()

                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ControlRefreshService)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the available products according to the current config.
    ''' </summary>
    ''' <value>The available products.</value>
    Public Property AvailableProducts As IProductInfo()
        Get
            Return _availableProducts
        End Get

        Friend Set
            _availableProducts = Value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(AvailableProducts)))
        End Set
    End Property

    ''' <summary>
    ''' Editing settings and the server administration command are kept opposite: True disables
    ''' BrowseToServerAdministration, and False enables it.
    ''' </summary>
    Public Property CanEditSettings As Boolean
        Get
            Return _canEditSettings
        End Get

        Friend Set

            _canEditSettings = Value

            ' Guards against the command not being created yet; in this class the command is
            ' created in the constructor, before any assignment to this property.
            If _browseToServerAdministration IsNot Nothing Then

                _browseToServerAdministration.CanExecute = Not Value
            End If


            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(CanEditSettings)))
        End Set
    End Property

    ''' <summary>
    ''' Neither the getter nor the setter raises PropertyChanged, so bindings do not see changes to
    ''' this flag.
    ''' </summary>
    Public Property HasChangesInSettings As Boolean
        Get
            Return _hasChangesInSettings
        End Get
        Set
            _hasChangesInSettings = Value
        End Set
    End Property

    ''' <summary>
    ''' Comes from the browse command, not the environment variable, so it can differ from
    ''' RLM_LICENSE until SaveSettings runs.
    ''' </summary>
    Public ReadOnly Property LicenseFileDirectoryName As String
        Get
            Return _broseForLicenseFileDirectory.SelectedDirectoryName
        End Get
    End Property

    Public ReadOnly Property StartExplorerCommand As StartExplorerCommand
        Get
            Return _startExplorerCommand
        End Get
    End Property

    Public ReadOnly Property BrowseForLicenseFileDirectory As Windows.Input.ICommand
        Get
            Return _broseForLicenseFileDirectory
        End Get
    End Property

    Public ReadOnly Property ShowAboutDialog As ShowAboutDialogCommand
        Get
            Return _showAboutDialog
        End Get
    End Property


    Public ReadOnly Property ApplyCommand As ApplyCommand
        Get
            Return _applyCommand
        End Get
    End Property

    Public ReadOnly Property CloseCommand As CloseCommand
        Get
            Return _closeCommand
        End Get
    End Property

    Public ReadOnly Property ActivateLicense As ActivateLicenseCommand
        Get
            Return _activateCommand
        End Get
    End Property

    Public ReadOnly Property StartRLMServiceCommand As StartRLMServiceCommand
        Get
            Return _startRLMServiceCommand
        End Get
    End Property

    Public ReadOnly Property StopRLMServiceCommand As StopRLMServiceCommand
        Get
            Return _stopRLMServiceCommand
        End Get
    End Property

    Public ReadOnly Property StartRefreshServiceCommand As StartRefreshServiceCommand
        Get
            Return _startRefreshServiceCommand
        End Get
    End Property

    Public ReadOnly Property StopRefreshServiceCommand As StopRefreshServiceCommand
        Get
            Return _stopRefreshServiceCommand
        End Get
    End Property

    Public ReadOnly Property BrowseToServerAdministration As BrowseToServerAdministrationCommand
        Get
            Return _browseToServerAdministration
        End Get
    End Property

    Public ReadOnly Property ShowHelp As ShowHelpCommand
        Get
            Return _showHelp
        End Get
    End Property

    Protected ReadOnly Property Timer As Timers.Timer
        Get
            Return _timer
        End Get
    End Property

    Public Property RlmServiceMessage As String
        Get
            Return _rlmServiceMessage
        End Get
        Friend Set
            If _rlmServiceMessage <> Value Then
                _rlmServiceMessage = Value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(RlmServiceMessage)))
            End If
        End Set
    End Property

    Public Property RefreshServiceMessage As String
        Get
            Return _refreshServiceMessage
        End Get
        Friend Set
            If _refreshServiceMessage <> Value Then
                _refreshServiceMessage = Value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(RefreshServiceMessage)))
            End If
        End Set
    End Property

    Public ReadOnly Property HostId As String
        Get
            Return _licenseFileController.GetHostId
        End Get
    End Property

    Public Property IsRlmServiceRunning As Boolean
        Get
            Return _isRlmServiceRunning
        End Get
        Friend Set
            If _isRlmServiceRunning <> Value Then
                _isRlmServiceRunning = Value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsRlmServiceRunning)))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Called only after writing the options file failed with an access or security exception; No
    ''' is the default button, and only an explicit Yes lets the start go ahead.
    ''' </summary>
    Private Function VerifyStartService() As Boolean

        Dim messageText As New StringBuilder
        messageText.AppendLine("Failed to write ISV options file due to unauthorized access.")
        messageText.AppendLine("This may indicate that you don't have write permission to the license file directory.")
        messageText.AppendLine("The License Manager Service will start, but may not work as intended.")
        messageText.AppendLine("It is recommended to change the license file directory and restart the service.")
        messageText.AppendLine("Do you really want to start the service?")

        Dim result As MessageBoxResult = MessageBox.Show(messageText.ToString(), "Warning", MessageBoxButton.YesNo,
                                                         MessageBoxImage.Information, MessageBoxResult.No)

        Return result = MessageBoxResult.Yes

    End Function

    ''' <summary>
    ''' Builds "&lt;directory&gt;\garneria.opt" and creates it only when it does not already exist,
    ''' so an existing file is never overwritten.
    ''' </summary>
    Private Sub WriteIsvOptionsFile()

        Dim fileName = LicenseFileDirectoryName

        ' A trailing backslash is added only when missing, e.g. "C:\Licenses" and "C:\Licenses\"
        ' both give "C:\Licenses\garneria.opt".
        If Not fileName.EndsWith(Path.DirectorySeparatorChar) Then
            fileName = fileName + Path.DirectorySeparatorChar
        End If

        fileName = fileName + "garneria.opt"

        If File.Exists(fileName) Then
            Return
        End If

        ' Exceptions from creating the file reach the caller; StartRLMService catches only
        ' UnauthorizedAccessException and SecurityException from this call.
        Using writer As New StreamWriter(fileName)

            writer.WriteLine(String.Format("TIMEOUTALL {0}", _timeout))
        End Using

    End Sub

    ''' <summary>
    ''' Starts the RLM service.
    ''' </summary>
    Public Sub StartRLMService(Optional silent As Boolean = False)

        ' Disable while thread works
        StartRLMServiceCommand.CanExecute = False

        ' Check license file directory
        If String.IsNullOrEmpty(LicenseFileDirectoryName) Then

            If Not silent Then
                MessageBox.Show("No License File Directory specified.")
            End If

            Return
        End If

        ' Each validation failure returns before any file, setting or service is touched; with
        ' silent set, no message box is shown.
        If Not Directory.Exists(LicenseFileDirectoryName) Then

            If Not silent Then
                MessageBox.Show("The specified License File Directory does not exist.")
            End If

            Return
        End If

        ' Write opt file
        Try
            ' In silent mode a permission failure cancels the start; otherwise the user is asked
            ' through VerifyStartService whether to start anyway.
            WriteIsvOptionsFile()
        Catch ex As UnauthorizedAccessException

            If silent Then
                Return
            End If

            If Not VerifyStartService() Then
                Return
            End If
        Catch ex As System.Security.SecurityException

            If silent Then
                Return
            End If

            If Not VerifyStartService() Then
                Return
            End If
        End Try

        ' The selection is cleared and RLM_LICENSE is written at Machine scope before the service
        ' is started, so the variable matches the chosen directory by then.
        SelectedActivationKey = Nothing

        SaveSettings()

        ' Start thread

        Dim runner As New ThreadStart(
                Sub()

                    ' Only a Stopped service is started and only a Paused one is continued; a
                    ' running or pending service is left as it is.
                    Dim service = FindServiceByName(_rlmServiceName)
                    If service IsNot Nothing Then
                        Select Case service.Status
                            Case ServiceControllerStatus.Stopped

                                service.Start()

                            Case ServiceControllerStatus.Paused

                                service.Continue()

                        End Select
                    End If
                End Sub)

        ' The lookup and start run on a new foreground thread to keep the UI responsive; the
        ' outcome shows up on a later timer tick as a status change.
        Dim workingThread = New Thread(runner)

        workingThread.Start()


    End Sub

    Public Function GetRlmService() As ServiceController
        Return FindServiceByName(_rlmServiceName)
    End Function

    Public Function GetRefreshService() As ServiceController
        Return FindServiceByName(_refreshServiceName)
    End Function

    ''' <summary>
    ''' Follows the same checks as StartRLMService but writes no options file, so it cannot fail on
    ''' permissions at that step.
    ''' </summary>
    Public Sub StartRefreshService(Optional silent As Boolean = False)

        ' Disable while thread works
        StartRefreshServiceCommand.CanExecute = False

        ' Check license file directory
        If String.IsNullOrEmpty(LicenseFileDirectoryName) Then

            If Not silent Then
                MessageBox.Show("No License File Directory specified.")
            End If

            Return
        End If

        If Not Directory.Exists(LicenseFileDirectoryName) Then

            If Not silent Then
                MessageBox.Show("The specified License File Directory does not exist.")
            End If
            Return
        End If

        SelectedActivationKey = Nothing

        SaveSettings()

        ' Start thread

        Dim runner As New ThreadStart(
                Sub()

                    ' Same state handling as for the RLM service: Stopped leads to Start, Paused
                    ' leads to Continue, and other states are ignored.
                    Dim service = FindServiceByName(_refreshServiceName)
                    If service IsNot Nothing Then
                        Select Case service.Status
                            Case ServiceControllerStatus.Stopped

                                service.Start()

                            Case ServiceControllerStatus.Paused

                                service.Continue()

                        End Select
                    End If
                End Sub)

        Dim workingThread = New Thread(runner)

        workingThread.Start()


    End Sub

    ''' <summary>
    ''' For example, an interval of 60 with logging on yields {"-interval", "60", "-log"}; without
    ''' logging the "-log" entry is left out.
    ''' </summary>
    Private Function GetRefreshServiceArguments() As String()

        Dim result = New List(Of String)

        result.Add("-interval")
        result.Add(LicenseRefreshInterval.ToString(CultureInfo.InvariantCulture))

        If IsRefreshLogEnabled Then

            result.Add("-log")
        End If

        Return result.ToArray()
    End Function

    ''' <summary>
    ''' The service name is captured by the lambda, so each call gets its own lookup on its own
    ''' thread.
    ''' </summary>
    Private Sub StopServiceByName(serviceName As String)

        ' Start thread

        Dim runner As New ThreadStart(
                Sub()
                    Dim service = FindServiceByName(serviceName)
                    If service IsNot Nothing Then
                        ' Stop is requested only for a Running service; Paused or pending services
                        ' are not stopped.
                        Select Case service.Status
                            Case ServiceControllerStatus.Running

                                service.[Stop]()
                        End Select
                    End If
                End Sub)

        Dim workingThread = New Thread(runner)

        workingThread.Start()

    End Sub

    ''' <summary>
    ''' The stop command is disabled right away; UpdateRLMState sets it again once the timer sees
    ''' the status change.
    ''' </summary>
    Public Sub StopRLMService()

        ' Disable while thread works
        StopRLMServiceCommand.CanExecute = False

        StopServiceByName(_rlmServiceName)

    End Sub

    Public Sub StopRefreshService()

        ' Disable while thread works
        StopRefreshServiceCommand.CanExecute = False

        StopServiceByName(_refreshServiceName)

    End Sub

    ''' <summary>
    ''' After a new directory is chosen, bindings are told the name changed, available products are
    ''' reloaded from it and the settings are marked as changed; activation keys are not reloaded
    ''' here.
    ''' </summary>
    Private Sub _broseForLicenseFileDirectory_Executed(ByVal sender As Object, ByVal e As EventArgs) Handles _broseForLicenseFileDirectory.Executed
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(LicenseFileDirectoryName)))

        UpdateAvailableLicenses()

        UserMadeChanges()
    End Sub

    ''' <summary>
    ''' Must be called after construction for the status polling in TimerElapsed to begin.
    ''' </summary>
    Public Sub Initialize()
        _timer.Start()
    End Sub

    Private Sub UpdateActivationKeys()

        ' BeginInvoke queues the update asynchronously, so callers off the Dispatcher thread
        ' return before the collection changes.
        If Me.CheckAccess Then
            DoUpdateActivationKeys()

        Else
            Me.Dispatcher.BeginInvoke(New Action(AddressOf DoUpdateActivationKeys))
        End If


    End Sub

    ''' <summary>
    ''' Performs a two-way diff between *.LIC file names in the directory and _activationKeys, then
    ''' applies removals before additions.
    ''' </summary>
    Private Sub DoUpdateActivationKeys()

        ' Throws if the directory does not exist; the constructor creates it first for that
        ' reason.
        Dim keyFiles = IO.Directory.GetFiles(Me.LicenseFileDirectoryName, "*.LIC")

        Dim keysAdd As New List(Of String)
        Dim keysRemove As New List(Of ActivationKeyPresenter)

        Dim keyFileActivationKeys As New List(Of String)

        For Each keyFile In keyFiles

            Dim activationKey = IO.Path.GetFileNameWithoutExtension(keyFile)

            keyFileActivationKeys.Add(activationKey)
        Next

        ' For example, files A.LIC and B.LIC against presenters B and C give keysAdd = {A}.
        For Each keyFileActivationKey In keyFileActivationKeys

            If _activationKeys.Where(
                Function(key) key.Value = keyFileActivationKey).FirstOrDefault Is Nothing Then

                keysAdd.Add(keyFileActivationKey)
            End If
        Next

        ' Continuing the example, C has no matching file and goes into keysRemove, so the result
        ' holds B and A.
        For Each activationKey In _activationKeys

            If keyFileActivationKeys.Where(
                Function(key) key = activationKey.Value).FirstOrDefault Is Nothing Then

                keysRemove.Add(activationKey)
            End If
        Next

        ' Changes are collected first and applied afterwards because changing _activationKeys
        ' while enumerating it would throw.
        For Each keyToRemove In keysRemove

            _activationKeys.Remove(keyToRemove)
        Next

        For Each keyToAdd In keysAdd

            _activationKeys.Add(
                New ActivationKeyPresenter With
                    {.Value = keyToAdd})
        Next


    End Sub

    Private Sub ShowError(message As String)
        MessageBox.Show(message, "Error")
    End Sub

    Private Sub ShowMessage(message As String)
        MessageBox.Show(message, "Info")
    End Sub


    ''' <summary>
    ''' Opens a separate license manager over the current directory just to read HostId; a failure
    ''' reading the id yields an empty string.
    ''' </summary>
    Private Function GetHostId() As String

        Dim result = String.Empty

        ' The Using block disposes the license manager even when reading HostId fails.
        Using _licenseManager As New SolbeLia.Security.RepriseImplementation.LicenseManager

            _licenseManager.Initialize(Me.LicenseFileDirectoryName, Nothing)

            Try

                result = _licenseManager.HostId
            Catch ex As Exception
                ' ignore
            End Try

        End Using

        Return result

    End Function


    ''' <summary>
    ''' Raises PropertyChanged through the CallerMemberName overload below, passing the name
    ''' explicitly.
    ''' </summary>
    Public Property LicenseFileControllerStatus As String
        Get
            Return _licenseFileControllerStatus
        End Get
        Set
            _licenseFileControllerStatus = Value
            Me.OnPropertyChanged("LicenseFileControllerStatus")
        End Set
    End Property

    ''' <summary>
    ''' When called with no argument from inside a property, the compiler passes that property's
    ''' name.
    ''' </summary>
    Protected Overloads Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = "")
        MyBase.OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' The requested ports are written into the context before Init and Activate so that the
    ''' activation uses them.
    ''' </summary>
    Public Sub ActivateLicenseKey(activationKey As String, serverPort As Integer, isvPort As Integer)

        Dim context = _licenseFileController.CreateActivationContext(activationKey, True)

        context.LicenseType.ServerPort = serverPort
        context.LicenseType.ISVPort = isvPort

        ' Init comes before Activate, matching the Init call made in the constructor.
        LicenseFileController.Init(context)
        LicenseFileController.Activate(context)

        ' Rescans the license directory so that key files written during activation appear, then
        ' asks the server to reread in the background.
        UpdateActivationKeys()

        RereadService()

    End Sub

    ''' <summary>
    ''' Runs on the thread pool; exceptions are only written to Trace, so callers never see a reread
    ''' failure.
    ''' </summary>
    Private Sub RereadService()
        Dim t = New Tasks.Task(Sub()
                             Try
                                 LicenseFileController.RereadISV()
                             Catch ex As Exception
                                 Trace.WriteLine(ex.Message)
                                 Trace.WriteLine(ex.StackTrace)
                             End Try
                         End Sub)
        t.Start()
    End Sub

    ''' <summary>
    ''' Uses the same CreateActivationContext-then-Init sequence as ActivateLicenseKey, followed by
    ''' Release and a background reread.
    ''' </summary>
    Public Sub ReleaseLicenseKey(activationKey As String)

        Dim currentHostId = GetHostId()

        Dim context = _licenseFileController.CreateActivationContext(activationKey, True)

        LicenseFileController.Init(context)
        LicenseFileController.Release(context)

        RereadService()
    End Sub

    ''' <summary>
    ''' A missing service disables both start and stop; otherwise the Select maps the service status
    ''' to the enabled commands.
    ''' </summary>
    Private Sub UpdateRLMState()
        If CheckAccess() Then

            Dim service = GetRlmService()

            If service Is Nothing Then

                _startRLMServiceCommand.CanExecute = False
                _stopRLMServiceCommand.CanExecute = False
                Return
            End If


            ' Running: only Stop and server administration are enabled. Stopped or Paused: only
            ' Start is enabled and settings are editable. Pending states disable all of them.
            Select Case service.Status

                Case ServiceControllerStatus.Running

                    ' Assigning CanEditSettings also sets BrowseToServerAdministration to its
                    ' opposite, and the explicit assignments below then fix it.
                    CanEditSettings = False

                    _stopRLMServiceCommand.CanExecute = True
                    _startRLMServiceCommand.CanExecute = False
                    _browseToServerAdministration.CanExecute = True


                    Exit Select

                Case ServiceControllerStatus.Stopped, ServiceControllerStatus.Paused

                    CanEditSettings = True

                    _startRLMServiceCommand.CanExecute = True
                    _stopRLMServiceCommand.CanExecute = False
                    _browseToServerAdministration.CanExecute = False
                    Exit Select
                Case Else

                    ' Here CanEditSettings = False first enables the administration command, and
                    ' the line below disables it again, so pending states end with it disabled.
                    CanEditSettings = False

                    _startRLMServiceCommand.CanExecute = False
                    _stopRLMServiceCommand.CanExecute = False
                    _browseToServerAdministration.CanExecute = False
                    Exit Select
            End Select
        Else
            ' Invoke is synchronous, so a timer-thread caller waits until the Dispatcher has
            ' applied the state.
            Dispatcher.Invoke(New Action(AddressOf UpdateRLMState))
        End If

    End Sub

    ''' <summary>
    ''' Same mapping as UpdateRLMState for the refresh commands, without touching CanEditSettings or
    ''' server administration.
    ''' </summary>
    Private Sub UpdateRefreshState()
        If CheckAccess() Then

            Dim service = GetRefreshService()

            If service Is Nothing Then

                _startRefreshServiceCommand.CanExecute = False
                _stopRefreshServiceCommand.CanExecute = False
                Return
            End If


            Select Case service.Status

                Case ServiceControllerStatus.Running

                    _stopRefreshServiceCommand.CanExecute = True

                    _startRefreshServiceCommand.CanExecute = False


                    Exit Select

                Case ServiceControllerStatus.Stopped, ServiceControllerStatus.Paused

                    _startRefreshServiceCommand.CanExecute = True

                    _stopRefreshServiceCommand.CanExecute = False

                    Exit Select
                Case Else


                    _startRefreshServiceCommand.CanExecute = False

                    _stopRefreshServiceCommand.CanExecute = False

                    Exit Select
            End Select
        Else
            Dispatcher.Invoke(New Action(AddressOf UpdateRefreshState))
        End If

    End Sub


    ''' <summary>
    ''' Matches on DisplayName and returns the first match; Nothing means no such service was found
    ''' or the enumeration failed, which is logged.
    ''' </summary>
    Friend Function FindServiceByName(serviceName As String) As ServiceController

        Try

            ' GetServices returns a fresh snapshot on every call, and the timer calls this twice
            ' per tick.
            Dim allServices = ServiceController.GetServices()

            Dim ourServices = From s In allServices
                              Where s.DisplayName = serviceName
                              Select s

            If ourServices.Count > 0 Then

                Return ourServices.First
            End If

            Return Nothing

        Catch ex As Exception
            Log.TraceException(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' A missing service counts as not running.
    ''' </summary>
    Private Function IsNamedServiceRunning(name As String) As Boolean
        Dim service = Me.FindServiceByName(name)

        If service Is Nothing Then

            Return False
        End If

        Return service.Status = ServiceControllerStatus.Running
    End Function


    ''' <summary>
    ''' Builds "License service is &lt;status&gt;." from the current status and updates
    ''' IsRlmServiceRunning on the way, marshalling to the Dispatcher when needed.
    ''' </summary>
    Friend Sub UpdateRLMServiceMessage()
        If CheckAccess() Then

            Dim service = FindServiceByName(_rlmServiceName)

            ' The not-installed message uses the full service display name instead of the short
            ' "License service" description.
            If service Is Nothing Then
                Me.RlmServiceMessage = String.Format("{0} is not installed.", _rlmServiceName)

            Else

                Dim status As String

                ' Pausing, starting and stopping leave IsRlmServiceRunning unchanged; continuing
                ' and running set it True, and every other status sets it False.
                Select Case service.Status
                    Case ServiceControllerStatus.PausePending

                        status = "pausing"

                        Exit Select
                    Case ServiceControllerStatus.StartPending

                        status = "starting"

                        Exit Select
                    Case ServiceControllerStatus.StopPending

                        status = "stopping"
                    ' VB Select Case never falls through, so this case ends without Exit Select.
                    Case ServiceControllerStatus.ContinuePending

                        status = "continuing"
                        IsRlmServiceRunning = True
                    Case ServiceControllerStatus.Running

                        IsRlmServiceRunning = True
                        status = service.Status.ToString().ToLower()
                    Case Else

                        IsRlmServiceRunning = False
                        status = service.Status.ToString().ToLower()

                        Exit Select
                End Select

                ' For example, a Running service gives "License service is running.", from the
                ' lowercased enum name.
                Dim serviceDescription As String = "License service"

                Me.RlmServiceMessage = String.Format("{0} is {1}.", serviceDescription, status)

            End If
        Else
            Dispatcher.Invoke(New Action(AddressOf UpdateRLMServiceMessage))
        End If

    End Sub

    ''' <summary>
    ''' Same wording scheme as UpdateRLMServiceMessage with the description "Refresh service"; it
    ''' has no running flag to update.
    ''' </summary>
    Friend Sub UpdateRefreshServiceMessage()
        If CheckAccess() Then

            Dim service = FindServiceByName(_refreshServiceName)

            If service Is Nothing Then
                Me.RefreshServiceMessage = String.Format("{0} is not installed.", _refreshServiceName)

            Else

                Dim status As String

                Select Case service.Status

                    Case ServiceControllerStatus.PausePending

                        status = "pausing"

                    Case ServiceControllerStatus.StartPending

                        status = "starting"

                    Case ServiceControllerStatus.StopPending

                        status = "stopping"
                    Case ServiceControllerStatus.ContinuePending

                        status = "continuing"

                    ' For example, Stopped gives "Refresh service is stopped.".
                    Case Else

                        status = service.Status.ToString().ToLower()

                End Select

                Dim serviceDescription As String = "Refresh service"

                Me.RefreshServiceMessage = String.Format("{0} is {1}.", serviceDescription, status)

            End If
        Else
            Dispatcher.Invoke(New Action(AddressOf UpdateRefreshServiceMessage))
        End If

    End Sub

    Private Sub RefreshServerStatus()

    End Sub

    ''' <summary>
    ''' Runs on the timer's worker thread and calls UpdateDateStamp on each wrapper directly,
    ''' without going through the Dispatcher.
    ''' </summary>
    Private Sub RefreshLicenseFileStatus()

        For Each keyFile In _keyWrappers

            keyFile.UpdateDateStamp()
        Next
    End Sub

    ''' <summary>
    ''' Disabled at the start and re-enabled in Finally, so ticks never overlap even when service
    ''' lookups take longer than 500 ms.
    ''' </summary>
    Protected Overridable Sub TimerElapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) _
        Handles _timer.Elapsed

        _timer.Enabled = False

        ' This will monitor appear and disappear of RLM lock files in the License File Directory
        Try
            RefreshLicenseFileStatus()

        Catch ex As Exception

        End Try

        ' A service that is not found leaves its status Nothing for this tick.
        Dim regularStatus As ServiceControllerStatus? = Nothing
        Dim expanderStatus As ServiceControllerStatus? = Nothing

        Try
            ' These are only necessary if one of the services is changed outside of the license manager


            Dim rlmService = FindServiceByName(_rlmServiceName)
            If rlmService IsNot Nothing Then

                regularStatus = rlmService.Status
            End If

            ' Comparing with a Nothing status gives Nothing, which If treats as False, so a
            ' service appearing or disappearing does not trigger an update; only a change between
            ' two known statuses does.
            If _previousRlmStatus.HasValue AndAlso _previousRlmStatus.Value <> regularStatus Then

                UpdateRLMState()

                UpdateRLMServiceMessage()
            End If


            ' While the service is running, available products are reloaded on every tick, opening
            ' a new license manager each time.
            If regularStatus = ServiceControllerStatus.Running Then
                UpdateAvailableLicenses()
            End If


            Dim refreshService = FindServiceByName(_refreshServiceName)
            If refreshService IsNot Nothing Then

                expanderStatus = refreshService.Status
            End If

            ' Same change detection as for the RLM service, applied to the refresh service.
            If _previousRefreshStatus.HasValue AndAlso _previousRefreshStatus.Value <> expanderStatus Then

                UpdateRefreshState()

                UpdateRefreshServiceMessage()
            End If

        Catch ex As Exception
            ' The exception is rethrown after the Finally block has recorded the statuses and
            ' restarted the timer.
            Throw
        Finally
            ' Statuses are stored even when an exception occurred, so the next tick compares
            ' against this tick's values.
            _previousRlmStatus = regularStatus
            _previousRefreshStatus = expanderStatus

            _timer.Enabled = True

        End Try
    End Sub

    ''' <summary>
    ''' Marks the settings as changed and enables Apply; Activate is only ever disabled here, never
    ''' enabled again.
    ''' </summary>
    Private Sub UserMadeChanges()
        _hasChangesInSettings = True

        _applyCommand.CanExecute = True

        ' OrElse skips Directory.Exists when the name is empty.
        If String.IsNullOrEmpty(Me.LicenseFileDirectoryName) OrElse Not Directory.Exists(Me.LicenseFileDirectoryName) Then
            _activateCommand.IsEnabled = False
        End If

    End Sub


    ''' <summary>
    ''' Reads the products from a short-lived license manager over the current directory; the
    ''' AvailableProducts setter raises PropertyChanged on the calling thread, which may be the
    ''' timer thread.
    ''' </summary>
    Friend Sub UpdateAvailableLicenses()

        Using _licenseManager As New SolbeLia.Security.RepriseImplementation.LicenseManager

            _licenseManager.Initialize(Me.LicenseFileDirectoryName, Nothing)

            Me.AvailableProducts = _licenseManager.GetAvailableProducts

        End Using

    End Sub


    ''' <summary>
    ''' Passes both ports to the controller; the persisted ServerPort and ISVPort settings are not
    ''' changed here.
    ''' </summary>
    Public Sub ChangeServerPorts(serverPort As Integer, isvPort As Integer)

        _licenseFileController.ChangeServerPort(serverPort, isvPort)
    End Sub

    ''' <summary>
    ''' Writes the current directory to the machine-level RLM_LICENSE variable; both start methods
    ''' call this before starting a service.
    ''' </summary>
    Friend Sub SaveSettings()
        System.Environment.SetEnvironmentVariable("RLM_LICENSE", Me.LicenseFileDirectoryName,
                                                   EnvironmentVariableTarget.Machine)
    End Sub

    ''' <summary>
    ''' The base class is disposed first and the timer is stopped afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _timer.Stop()

    End Sub

End Class
