Imports System.ComponentModel
Imports System.Threading
Imports System.Threading.Tasks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application

''' <summary>
''' Runs the command sheet of the configurator: the workbook of the application's configurator
''' file, or the active workbook. Activated with {selectedRowsOnly, showProgress}; with
''' selectedRowsOnly only the rows selected in the workbook run.
''' </summary>
<Mode>
Public Class RunMode
    Inherits Mode

    Private _engine As CommandEngine
    Private _workbook As IWorkbook
    Private _cancellation As CancellationTokenSource
    Private _tasks As Task()
    Private _showProgress As Boolean
    Private _completed As CommandEngineCompletedEventArgs

    Public Sub New(application As Application)
        MyBase.New(application)
        Presenter = New RunModePresenter(Me)
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

    ''' <summary>
    ''' The engine of the current run; PropertyChanged tells when a new run starts.
    ''' </summary>
    Public ReadOnly Property Engine As CommandEngine
        Get
            Return _engine
        End Get
    End Property

    ''' <summary>
    ''' How the current run ended; Nothing until it has.
    ''' </summary>
    Public ReadOnly Property Completed As CommandEngineCompletedEventArgs
        Get
            Return _completed
        End Get
    End Property

    Public ReadOnly Property ShowProgress As Boolean
        Get
            Return _showProgress
        End Get
    End Property

    Public Overrides ReadOnly Property IsWorking As Boolean
        Get
            Return _tasks IsNot Nothing AndAlso _tasks.Any(Function(t) Not t.IsCompleted)
        End Get
    End Property

    Public Overrides ReadOnly Property IsCanceled As Boolean
        Get
            Return _cancellation IsNot Nothing AndAlso _cancellation.IsCancellationRequested
        End Get
    End Property

    ''' <summary>
    ''' Stops the run after the step that is running.
    ''' </summary>
    Public Overrides Sub Cancel()
        If _cancellation IsNot Nothing Then _cancellation.Cancel()
    End Sub

    ''' <summary>
    ''' Waits until the run has ended; False when it did not end in time.
    ''' </summary>
    Public Function Wait(timeout As TimeSpan) As Boolean
        If _tasks Is Nothing Then Return True
        Return Task.WaitAll(_tasks, timeout)
    End Function

    Public Overrides Sub Activate()
        Activate(New Object() {False, False})
    End Sub

    Public Overrides Sub Activate(parameters As Object())
        MyBase.Activate()
        Dim selectedRowsOnly As Boolean = parameters IsNot Nothing AndAlso parameters.Length > 0 AndAlso CBool(parameters(0))
        _showProgress = parameters IsNot Nothing AndAlso parameters.Length > 1 AndAlso CBool(parameters(1))
        Dim application = DirectCast(Me.Application, Application)
        _workbook = application.GetConfiguratorWorkbook()
        If _workbook Is Nothing Then
            Throw New CommandSourceException("There is no configurator workbook to run.")
        End If
        Dim rows As IEnumerable(Of Integer) = Nothing
        If selectedRowsOnly Then
            Dim selection = _workbook.GetSelectionInfo()
            If selection IsNot Nothing Then rows = Enumerable.Range(selection.Row, Math.Max(selection.Rows, 1))
        End If
        Dim settings = TryCast(application.Settings, RegistrySettings)
        Dim source As New ExcelCommandSource(_workbook, ExcelCommandSource.CommandSheetName, rows, settings Is Nothing OrElse settings.UpdateExcelStatusColumn)
        _engine = application.CreateEngine(source)
        AddHandler _engine.Completed, Sub(sender, e) _completed = e
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Engine)))
        _cancellation = New CancellationTokenSource()
        _tasks = _engine.RunTasks(_cancellation.Token)
    End Sub

    Public Overrides Sub Terminate()
        Cancel()
        MyBase.Terminate()
    End Sub

End Class

''' <summary>
''' Presenter of a run: the steps run so far, in order, and the messages of failed steps.
''' </summary>
Public Class RunModePresenter
    Inherits ConfiguratorModePresenter

    Private ReadOnly _commands As New ObjectModel.ObservableCollection(Of ExecutedCommandPresenter)
    Private ReadOnly _messages As MessageService
    Private ReadOnly _cancelCommand As Library.SimpleCommand
    Private WithEvents _engine As CommandEngine
    Private WithEvents _mode As RunMode

    Friend Sub New(mode As RunMode)
        MyBase.New(mode)
        _mode = mode
        _messages = New MessageService(mode)
        _cancelCommand = New Library.SimpleCommand(mode, AddressOf mode.Cancel) With {.CanExecute = True}
    End Sub

    Public ReadOnly Property Commands As ObjectModel.ObservableCollection(Of ExecutedCommandPresenter)
        Get
            Return _commands
        End Get
    End Property

    Public ReadOnly Property Messages As MessageService
        Get
            Return _messages
        End Get
    End Property

    Public ReadOnly Property CancelCommand As ICommandPresenter
        Get
            Return _cancelCommand
        End Get
    End Property

    ''' <summary>
    ''' The presenter of the step that follows the given one by offset rows, or of the last step
    ''' when there are fewer; Nothing when the step is not listed.
    ''' </summary>
    Public Overrides Function GetCommandPresenter(info As Command, offset As Integer) As ExecutedCommandPresenter
        SyncLock _commands
            Dim index = _commands.ToList().FindIndex(Function(p) p.Command Is info)
            If index < 0 Then Return Nothing
            Return _commands(Math.Min(index + offset, _commands.Count - 1))
        End SyncLock
    End Function

    Private Sub _mode_PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Handles _mode.PropertyChanged
        If e.PropertyName = NameOf(RunMode.Engine) Then _engine = _mode.Engine
    End Sub

    ''' <summary>
    ''' The engine reports from its own thread; the presenters change on the dispatcher's.
    ''' </summary>
    Private Sub OnDispatcher(action As Action)
        If CheckAccess() Then
            action()
        Else
            Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Normal, action)
        End If
    End Sub

    Private Sub _engine_NewCommand(sender As Object, e As CommandEventArgs) Handles _engine.NewCommand
        OnDispatcher(Sub()
                         Dim presenter As New ExecutedCommandPresenter(ServiceContainer, e.Info)
                         SyncLock _commands
                             _commands.Add(presenter)
                         End SyncLock
                     End Sub)
    End Sub

    Private Sub _engine_CommandFailed(sender As Object, e As CommandFailedEventArgs) Handles _engine.CommandFailed
        OnDispatcher(Sub() _messages.ReportMessage(e.Exception.Message, e.Info.ToString(), e.Exception))
    End Sub

    Private Sub _engine_Completed(sender As Object, e As CommandEngineCompletedEventArgs) Handles _engine.Completed
        OnDispatcher(Sub() _cancelCommand.CanExecute = False)
    End Sub

End Class

''' <summary>
''' One step of a run as the run's list shows it.
''' </summary>
Public Class ExecutedCommandPresenter
    Inherits Library.PresenterBase

    Private ReadOnly _command As Command
    Private _isSelected As Boolean

    Friend Sub New(serviceContainer As IServiceContainer, command As Command)
        MyBase.New(serviceContainer)
        _command = command
    End Sub

    Public ReadOnly Property Command As Command
        Get
            Return _command
        End Get
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            _isSelected = value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsSelected)))
        End Set
    End Property

End Class
