Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Cad

''' <summary>
''' The AutomateWorks application, hosted by the CAD add-in, the stand-alone program or the worker.
''' It knows the configurator workbook the run, edit and link modes work on, and creates the steps
''' it runs itself (file steps and programs).
''' </summary>
Public MustInherit Class Application
    Inherits Library.Application.Application

    Private _hideUpdates As Boolean
    Private _configuratorFileName As String
    Private _dataAdapter As IDataAdapter

    Protected Sub New(host As IApplicationHost)
        MyBase.New(host)
    End Sub

    ''' <summary>
    ''' Raised when the settings were changed and saved.
    ''' </summary>
    Public Event SettingsChanged As EventHandler

    Protected Friend Sub OnSettingsChanged(e As EventArgs)
        RaiseEvent SettingsChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Set when the user chose not to be told about the available update in this session.
    ''' </summary>
    Public Property HideUpdates As Boolean
        Get
            Return _hideUpdates
        End Get
        Set(value As Boolean)
            _hideUpdates = value
            OnPropertyChanged(NameOf(HideUpdates))
        End Set
    End Property

    ''' <summary>
    ''' The configurator workbook to run or edit; Nothing means the active workbook of the
    ''' spreadsheet program.
    ''' </summary>
    Public Property ConfiguratorFileName As String
        Get
            Return _configuratorFileName
        End Get
        Set(value As String)
            _configuratorFileName = value
            OnPropertyChanged(NameOf(ConfiguratorFileName))
        End Set
    End Property

    Public Shadows ReadOnly Property Presenter As ApplicationPresenter
        Get
            Return TryCast(MyBase.Presenter, ApplicationPresenter)
        End Get
    End Property

    Protected Overrides Function CreatePresenter() As IApplicationPresenter
        Return New ApplicationPresenter(Me)
    End Function

    ''' <summary>
    ''' Hosted by the CAD system, the application shows itself in a task pane of the host; on its own
    ''' it has a ribbon window.
    ''' </summary>
    Protected Overrides Function CreateMainUserInterface() As IUserInterface
        If Not IsHostedByCadSystem Then Return MyBase.CreateMainUserInterface()
        Dim factory = GetService(Of IUserInterfaceFactory)()
        If factory Is Nothing Then Return Nothing
        Dim ui = factory.CreateUserInterface(UserInterfaceType.TaskPane)
        ui.IconResourceKey = "MainUserInterfaceIcon"
        ui.ToolTip = ProductKeyString
        If Presenter IsNot Nothing Then ui.View = Presenter.CreateView()
        ui.Initialize()
        Return ui
    End Function

    ''' <summary>
    ''' True when the application runs inside the CAD system (its add-in).
    ''' </summary>
    Private ReadOnly Property IsHostedByCadSystem As Boolean
        Get
            Return Host IsNot Nothing AndAlso (Host.HostType = ApplicationHostType.AddIn OrElse Host.HostType = ApplicationHostType.Plugin)
        End Get
    End Property

    Public Overrides Function CreateSettings() As IApplicationSettings
        Dim settings As New RegistrySettings With {.RegistryKeyName = RegistryKeyName}
        settings.ReadFromRegistry()
        Return settings
    End Function

    ''' <summary>
    ''' The spreadsheet adapter the modes of the application share.
    ''' </summary>
    Public Function GetDataAdapter() As IDataAdapter
        If _dataAdapter Is Nothing Then _dataAdapter = CreateDataAdapter()
        Return _dataAdapter
    End Function

    ''' <summary>
    ''' The spreadsheet adapter of the host, or a new Excel adapter when the host offers none.
    ''' </summary>
    Private Function CreateDataAdapter() As IDataAdapter
        Dim adapter = MyBase.GetService(Of IDataAdapter)()
        If adapter Is Nothing Then adapter = New ExcelAdapter()
        Return adapter
    End Function

    ''' <summary>
    ''' A presenter that asks for a spreadsheet adapter gets one of its own, which it shuts down
    ''' when it is done.
    ''' </summary>
    Public Overrides Function GetService(Of T)() As T
        If GetType(T) Is GetType(IDataAdapter) Then Return CType(CreateDataAdapter(), T)
        Return MyBase.GetService(Of T)()
    End Function

    ''' <summary>
    ''' The workbook of the configurator file, or the active workbook when no file is set.
    ''' </summary>
    Public Function GetConfiguratorWorkbook() As IWorkbook
        Dim adapter = GetDataAdapter()
        If String.IsNullOrEmpty(ConfiguratorFileName) Then Return adapter.GetActiveWorkbook()
        Return adapter.GetWorkbook(ConfiguratorFileName)
    End Function

    Protected Overridable Function CreateUsageRecorder() As UsageRecorder
        Return New Aw4UsageRecorder()
    End Function

    ''' <summary>
    ''' The engine that runs the given commands: in this process when it hosts the CAD system (the
    ''' add-in) or has no host, otherwise through the add-in.
    ''' </summary>
    Public Function CreateEngine(source As CommandSource) As CommandEngine
        If Host Is Nothing OrElse IsHostedByCadSystem Then
            Return New LocalCommandEngine(Me, source, CreateUsageRecorder())
        End If
        Return New RemoteCommandEngine(Me, source, CreateUsageRecorder())
    End Function

    ''' <summary>
    ''' Creates the steps that run in this process: file steps and programs, and in the CAD add-in
    ''' the steps of the CAD session's command factory. Nothing means the step runs in the add-in.
    ''' </summary>
    Public Overridable Function CreateCommand(info As Command) As CommandImplementation
        If TypeOf info Is CopyFileCommand Then Return New CopyFileCommandImplementation(DirectCast(info, CopyFileCommand))
        If TypeOf info Is DeleteFileCommand Then Return New DeleteteFileCommandImplementation(DirectCast(info, DeleteFileCommand))
        If TypeOf info Is CloseFileCommand Then Return New CloseFileCommandImplementation(DirectCast(info, CloseFileCommand))
        If TypeOf info Is RunVbScriptCommand Then Return New RunVbScriptCommandImplementation(DirectCast(info, RunVbScriptCommand))
        If TypeOf info Is RunExecutableCommand Then Return New RunExecutableCommandImplementation(DirectCast(info, RunExecutableCommand))
        Dim factory = GetService(Of ICommandFactory)()
        If factory IsNot Nothing Then Return factory.CreateCommand(info)
        Return Nothing
    End Function

    ''' <summary>
    ''' Activates the available mode of the given type, if there is one.
    ''' </summary>
    Public Overloads Function ActivateMode(modeType As Type, ParamArray parameters As Object()) As Boolean
        Dim descriptor = AvailableModes.FirstOrDefault(Function(d) modeType.IsAssignableFrom(d.ModeType))
        If descriptor Is Nothing Then Return False
        If parameters.Length = 0 Then
            MyBase.ActivateMode(descriptor)
        Else
            MyBase.ActivateMode(descriptor, parameters)
        End If
        Return ActiveMode IsNot Nothing AndAlso modeType.IsInstanceOfType(ActiveMode)
    End Function

    ''' <summary>
    ''' Activates the application's home mode.
    ''' </summary>
    Public Shadows Sub ActivateHomeMode()
        ActivateMode(GetType(HomeMode))
    End Sub

    ''' <summary>
    ''' Runs the configurator; with selectedRowsOnly only the rows selected in the workbook.
    ''' </summary>
    Public Sub ActivateRunMode(selectedRowsOnly As Boolean, showProgress As Boolean)
        ActivateMode(GetType(RunMode), selectedRowsOnly, showProgress)
    End Sub

    Public Sub ActivateLinkMode()
        ActivateMode(GetType(LinkMode))
    End Sub

    Public Sub ActivateLoginMode()
        ActivateMode(GetType(LoginMode))
    End Sub

    ''' <summary>
    ''' Carries out a command line handed over by the spreadsheet add-in, for example
    ''' "-Mode RunConfigurator -SelectedRowsOnly True -ShowProgress", "-Mode Link" or, in the worker,
    ''' "-Mode SubmitJob".
    ''' </summary>
    Public Overridable Sub ExecuteCommand(argument As String)
        Dim parser As New Library.CommandLineParser()
        parser.Parse(If(argument, String.Empty).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries))
        Dim result = parser.Result
        Dim mode As String = Nothing
        result.TryGetValue("Mode", mode)
        Select Case mode
            Case "RunConfigurator"
                ActivateRunMode(IsSet(result, "SelectedRowsOnly"), IsSet(result, "ShowProgress"))
            Case "Link"
                ActivateLinkMode()
            Case "SubmitJob"
                ActivateMode(GetType(CreateJobMode))
            Case Else
                ActivateHomeMode()
        End Select
    End Sub

    Private Shared Function IsSet(result As Dictionary(Of String, String), name As String) As Boolean
        Dim value As String = Nothing
        Dim flag As Boolean
        Return result.TryGetValue(name, value) AndAlso Boolean.TryParse(value, flag) AndAlso flag
    End Function

End Class
