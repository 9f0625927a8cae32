Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Resources

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' The application object: it owns the settings, the license, the modes, the presenter and
    ''' the main user interface, and runs queued tasks when the host is idle.
    ''' </summary>
    Partial Public MustInherit Class ApplicationBase
        Implements ILogger

#Region "Nested types"

        Public Delegate Sub TaskDelegate(token As CancellationToken)

        ''' <summary>
        ''' A unit of work queued on the application.
        ''' </summary>
        Public Class Task

            Private ReadOnly _cancellation As New CancellationTokenSource

            Public Sub New(callback As TaskDelegate, description As String, completed As Action, failed As Action(Of Exception), isCancellable As Boolean, runsInBackground As Boolean)
                Me.Callback = callback
                Me.Description = description
                Me.Completed = completed
                Me.Failed = failed
                Me.IsCancellable = isCancellable
                Me.RunsInBackground = runsInBackground
            End Sub

            Public ReadOnly Property Callback As TaskDelegate
            Public ReadOnly Property Description As String
            Public ReadOnly Property Completed As Action
            Public ReadOnly Property Failed As Action(Of Exception)
            Public ReadOnly Property IsCancellable As Boolean
            Public ReadOnly Property RunsInBackground As Boolean

            Public ReadOnly Property IsCancelled As Boolean
                Get
                    Return _cancellation.IsCancellationRequested
                End Get
            End Property

            Public Sub Cancel()
                _cancellation.Cancel()
            End Sub

            ''' <summary>
            ''' Runs the callback with the task's token, then the completion callback. A failure goes
            ''' to the failure callback when there is one and is rethrown otherwise.
            ''' </summary>
            Public Sub Execute()
                If IsCancelled Then Return
                Try
                    Callback.Invoke(_cancellation.Token)
                    If Completed IsNot Nothing Then Completed.Invoke()
                Catch ex As Exception When Failed IsNot Nothing
                    Failed.Invoke(ex)
                End Try
            End Sub

            Public Overrides Function ToString() As String
                Return Description
            End Function

        End Class

        Public Class TaskEventArgs
            Inherits EventArgs

            Public Sub New(task As Task)
                Me.Task = task
            End Sub

            Public ReadOnly Property Task As Task
        End Class

        ''' <summary>
        ''' The queue of tasks waiting to run.
        ''' </summary>
        Public Class TaskQueue
            Public ReadOnly Property Items As New ConcurrentQueue(Of Task)
        End Class

#End Region

#Region "Fields"

        Private ReadOnly _host As IApplicationHost
        Private ReadOnly _taskQueue As New TaskQueue
        Private ReadOnly _extensionLicenses As New Dictionary(Of String, ILicense)
        Private ReadOnly _extensions As New List(Of ApplicationExtension)
        Private _license As ILicense
        Private _settings As IApplicationSettings
        Private _activationSettings As ActivationControllerSettings
        Private _activationContext As ActivationContext
        Private _presenter As IApplicationPresenter
        Private _mainUserInterface As IUserInterface
        Private _activeMode As IApplicationMode
        Private _availableModes As IApplicationModeDescriptor()
        Private _translationProvider As ITranslationProvider
        Private _idleCallback As IDisposable
        Private _isPaused As Boolean

#End Region

#Region "Constructors"

        Protected Sub New(host As IApplicationHost)
            _host = host
        End Sub

#End Region

#Region "Events"

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Event PropertyChanging As PropertyChangingEventHandler Implements INotifyPropertyChanging.PropertyChanging
        Public Event ModeActivated As EventHandler
        Public Event TaskEnqueued As EventHandler(Of TaskEventArgs)
        Public Event TaskExecuted As EventHandler(Of TaskEventArgs)

        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Protected Overridable Sub OnPropertyChanging(propertyName As String)
            RaiseEvent PropertyChanging(Me, New PropertyChangingEventArgs(propertyName))
        End Sub

#End Region

#Region "Overridable application description"

        Public Overridable ReadOnly Property ReleaseNotesFileName As String Implements IApplication.ReleaseNotesFileName
            Get
                Return String.Empty
            End Get
        End Property

        Public Overridable ReadOnly Property HelpFileName As String Implements IApplication.HelpFileName
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' The HKCU key under which the extensions of the application are registered.
        ''' </summary>
        Public Overridable ReadOnly Property ExtensionRegistryKey As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The resource XML of the UI strings, relative to the application's directory.
        ''' </summary>
        Public Overridable ReadOnly Property StringResourcePath As String
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The name the application is licensed under.
        ''' </summary>
        Protected Overridable ReadOnly Property ApplicationName As String
            Get
                If AssemblyInfo IsNot Nothing Then Return AssemblyInfo.ProductName
                Return Me.GetType().Assembly.GetName().Name
            End Get
        End Property

        Protected Overridable ReadOnly Property AssemblyInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
            Get
                Return Nothing
            End Get
        End Property

        Protected Overridable ReadOnly Property ApplicationVersion As Version
            Get
                If AssemblyInfo IsNot Nothing Then Return AssemblyInfo.Version
                Return Me.GetType().Assembly.GetName().Version
            End Get
        End Property

        Protected Overridable Function CreatePresenter() As IApplicationPresenter
            Return Nothing
        End Function

        ''' <summary>
        ''' Creates the main window through the host's user interface factory, or Nothing when the
        ''' host offers none.
        ''' </summary>
        Protected Overridable Function CreateMainUserInterface() As IUserInterface
            Dim factory = GetService(Of IUserInterfaceFactory)()
            If factory Is Nothing Then Return Nothing
            Dim ui = factory.CreateUserInterface(UserInterfaceType.RibbonWindow)
            If ui IsNot Nothing AndAlso _presenter IsNot Nothing Then
                ui.View = _presenter.CreateView()
            End If
            Return ui
        End Function

        ''' <summary>
        ''' The modes the application offers; by default those of the host's mode factory.
        ''' </summary>
        Protected Overridable Function ResolveAvailableModes() As IApplicationModeDescriptor()
            Dim factory = GetService(Of IApplicationModeFactory)()
            If factory Is Nothing Then Return New IApplicationModeDescriptor() {}
            Return factory.GetAvailableModes()
        End Function

        Public Overridable Function CreateSettings() As IApplicationSettings
            Return Nothing
        End Function

        ''' <summary>
        ''' The application's license, checked out from the host's license manager.
        ''' </summary>
        Protected Overridable Function CreateLicense() As ILicense
            Dim manager = GetService(Of ILicenseManager)()
            If manager Is Nothing Then Return Nothing
            Return manager.GetLicense(ApplicationName, ApplicationVersion, 1)
        End Function

#End Region

#Region "IApplication properties"

        Public ReadOnly Property Host As IApplicationHost Implements IApplication.Host
            Get
                Return _host
            End Get
        End Property

        Public ReadOnly Property LicenseManager As ILicenseManager Implements IApplication.LicenseManager
            Get
                If _license IsNot Nothing AndAlso _license.Manager IsNot Nothing Then Return _license.Manager
                Return GetService(Of ILicenseManager)()
            End Get
        End Property

        Public ReadOnly Property ActiveMode As IApplicationMode Implements IApplication.ActiveMode
            Get
                Return _activeMode
            End Get
        End Property

        Public ReadOnly Property AvailableModes As IEnumerable(Of IApplicationModeDescriptor) Implements IApplication.AvailableModes
            Get
                If _availableModes Is Nothing Then
                    _availableModes = ResolveAvailableModes()
                End If
                Return _availableModes
            End Get
        End Property

        Public ReadOnly Property Presenter As IApplicationPresenter Implements IApplication.Presenter
            Get
                Return _presenter
            End Get
        End Property

        Public ReadOnly Property MainUserInterface As IUserInterface Implements IApplication.MainUserInterface
            Get
                Return _mainUserInterface
            End Get
        End Property

        Public ReadOnly Property License As ILicense Implements IApplication.License
            Get
                Return _license
            End Get
        End Property

        Public ReadOnly Property Settings As IApplicationSettings Implements IApplication.Settings
            Get
                Return _settings
            End Get
        End Property

        Public ReadOnly Property ActivationSettings As ActivationControllerSettings Implements IApplication.ActivationSettings
            Get
                If _activationSettings Is Nothing Then
                    _activationSettings = New ActivationControllerSettings
                    If _settings IsNot Nothing AndAlso _settings.ActivationTimeout > 0 Then
                        _activationSettings.Timeout = _settings.ActivationTimeout
                    End If
                End If
                Return _activationSettings
            End Get
        End Property

        Public ReadOnly Property ActivationContext As ActivationContext Implements IApplication.ActivationContext
            Get
                If _activationContext Is Nothing Then
                    _activationContext = CreateActivationContext(ApplicationName)
                End If
                Return _activationContext
            End Get
        End Property

        Public ReadOnly Property Extensions As IEnumerable(Of ApplicationExtension)
            Get
                Return _extensions
            End Get
        End Property

#End Region

#Region "Licenses"

        Public Function GetLicenseFor(licensedApplicationName As String) As ILicense Implements IApplication.GetLicenseFor
            If _license IsNot Nothing AndAlso String.Equals(_license.ProductName, licensedApplicationName, StringComparison.OrdinalIgnoreCase) Then
                Return _license
            End If
            Dim result As ILicense = Nothing
            _extensionLicenses.TryGetValue(licensedApplicationName, result)
            Return result
        End Function

        ''' <summary>
        ''' Builds a new activation context from the settings: the activation code and licence
        ''' directory of the licensed application and the activation server's address.
        ''' </summary>
        Public Function CreateActivationContext(licensedApplicationName As String) As ActivationContext Implements IApplication.CreateActivationContext
            Dim version = ApplicationVersion
            Dim context As New ActivationContext With {
                .Product = New ProductInfo With {.Name = licensedApplicationName, .Abbreviation = licensedApplicationName},
                .LicenseType = New LicenseTypeInfo,
                .Version = New ProductVersionInfo With {.Major = version.Major, .Minor = version.Minor, .Build = Math.Max(version.Build, 0), .Revision = Math.Max(version.Revision, 0)},
                .Workstation = New WorksStationInfo With {.Name = Environment.MachineName},
                .ActivationServer = New ActivationServerInfo}
            If _settings IsNot Nothing Then
                context.ActivationKey = _settings.ActivationCodeFor(licensedApplicationName)
                context.Workstation.LicenseDirectory = _settings.LicenseFileDirectoryName
                context.ActivationServer.BaseAddress = _settings.ActivationServerUri
            End If
            Dim manager = LicenseManager
            If manager IsNot Nothing Then context.Workstation.HostId = manager.HostId
            Return context
        End Function

        ''' <summary>
        ''' Checks the application's license out again; True when it and every extension license
        ''' are valid.
        ''' </summary>
        Public Overridable Function RefreshLicense() As Boolean Implements IApplication.RefreshLicense
            If _license Is Nothing Then Return False
            Try
                _license.Checkout()
            Catch ex As SecurityException
                LogWarning("License check out failed: {0}", ex.Message)
            End Try
            Return _license.IsValid AndAlso _extensionLicenses.Values.All(Function(l) l.IsValid)
        End Function

        Public Function CanShowActivationDialog() As Boolean Implements IApplication.CanShowActivationDialog
            Return ActivationContext IsNot Nothing AndAlso AvailableModes.Any(Function(d) GetType(ActivationMode).IsAssignableFrom(d.ModeType))
        End Function

        ''' <summary>
        ''' Shows the activation mode, which reports what the request carries.
        ''' </summary>
        Public Overridable Sub RequestActivatingLicense(e As RequestActivatingLicenseEventArgs) Implements IApplication.RequestActivatingLicense
            Dim descriptor = AvailableModes.FirstOrDefault(Function(d) GetType(ActivationMode).IsAssignableFrom(d.ModeType))
            If descriptor Is Nothing Then descriptor = New ApplicationModeDescriptor(Me, GetType(ActivationMode))
            ActivateMode(descriptor, New Object() {e})
            If e IsNot Nothing Then e.Handled = True
        End Sub

#End Region

#Region "Modes"

        Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplication.CanActivateMode
            If descriptor Is Nothing Then Return False
            Return _host Is Nothing OrElse _host.CanActivateMode(descriptor)
        End Function

        Private Function CreateMode(descriptor As IApplicationModeDescriptor) As IApplicationMode
            Dim factory = GetService(Of IApplicationModeFactory)()
            If factory IsNot Nothing Then
                Dim mode = factory.CreateMode(descriptor)
                If mode IsNot Nothing Then Return mode
            End If
            Return CType(Activator.CreateInstance(descriptor.ModeType, Me), IApplicationMode)
        End Function

        Public Sub ActivateMode(descriptor As IApplicationModeDescriptor) Implements IApplication.ActivateMode
            ActivateMode(descriptor, Nothing)
        End Sub

        ''' <summary>
        ''' Terminates the active mode and activates a new instance of the described one, which
        ''' then queues its tasks (RunTasks). Nothing changes when the mode cannot be activated.
        ''' </summary>
        Public Sub ActivateMode(descriptor As IApplicationModeDescriptor, parameters As Object()) Implements IApplication.ActivateMode
            If Not CanActivateMode(descriptor) Then Return
            Dim newMode = CreateMode(descriptor)
            OnPropertyChanging(NameOf(ActiveMode))
            Dim previousMode = _activeMode
            If previousMode IsNot Nothing Then
                previousMode.Terminate()
                previousMode.Dispose()
            End If
            _activeMode = newMode
            If parameters Is Nothing Then
                newMode.Activate()
            Else
                newMode.Activate(parameters)
            End If
            newMode.RunTasks()
            OnPropertyChanged(NameOf(ActiveMode))
            RaiseEvent ModeActivated(Me, EventArgs.Empty)
        End Sub

        Public Sub ActivateModeAsDialog(descriptor As IApplicationModeDescriptor) Implements IApplication.ActivateModeAsDialog
            ActivateModeAsDialog(descriptor, Nothing)
        End Sub

        ''' <summary>
        ''' Runs a new instance of the described mode in a modal dialog; the active mode stays.
        ''' </summary>
        Public Sub ActivateModeAsDialog(descriptor As IApplicationModeDescriptor, parameters As Object()) Implements IApplication.ActivateModeAsDialog
            If Not CanActivateMode(descriptor) Then Return
            Dim factory = GetService(Of IUserInterfaceFactory)()
            If factory Is Nothing Then Return
            Using mode = CreateMode(descriptor)
                If parameters Is Nothing Then mode.Activate() Else mode.Activate(parameters)
                Dim dialog = factory.CreateUserInterface(UserInterfaceType.Dialog)
                If mode.Presenter IsNot Nothing Then dialog.View = mode.Presenter.CreateView()
                dialog.Show(True)
                mode.Terminate()
            End Using
        End Sub

        ''' <summary>
        ''' Activates the application's home mode, the available mode whose type is named HomeMode.
        ''' </summary>
        Public Sub ActivateHomeMode()
            Dim descriptor = AvailableModes.FirstOrDefault(Function(d) d.ModeType IsNot Nothing AndAlso d.ModeType.Name = "HomeMode")
            If descriptor IsNot Nothing Then ActivateMode(descriptor)
        End Sub

#End Region

#Region "Lifetime"

        Public Overridable Sub InitializeApplication() Implements IApplication.InitializeApplication
            InitializeServices()
            If Not String.IsNullOrEmpty(ExtensionRegistryKey) Then
                For Each extension In New ApplicationExtensionFactory(ExtensionRegistryKey).CreateExtensions(Me)
                    extension.Initialize()
                    _extensions.Add(extension)
                    ' The modes its assembly declares join those the host's mode factory offers.
                    TryCast(GetService(Of IApplicationModeFactory)(), ModeFactory)?.AddModes(extension.GetType().Assembly)
                    If extension.License IsNot Nothing Then
                        _extensionLicenses(extension.LicenseName) = extension.License
                    End If
                Next
            End If
            _mainUserInterface = CreateMainUserInterface()
            If _host IsNot Nothing Then
                _idleCallback = _host.SetIdleCallback(AddressOf RunPendingTasks)
            End If
            ActivateHomeMode()
        End Sub

        Public Overridable Sub TerminateApplication() Implements IApplication.TerminateApplication
            If _idleCallback IsNot Nothing Then
                _idleCallback.Dispose()
                _idleCallback = Nothing
            End If
            CancelAllTasks()
            If _activeMode IsNot Nothing Then
                _activeMode.Terminate()
                _activeMode.Dispose()
                _activeMode = Nothing
            End If
            For Each extension In _extensions
                extension.Terminate()
            Next
            _extensions.Clear()
            TerminateServices()
            If _mainUserInterface IsNot Nothing Then
                _mainUserInterface.Terminate()
                _mainUserInterface = Nothing
            End If
        End Sub

        Public Overridable Sub InitializeServices() Implements IApplication.InitializeServices
            _settings = CreateSettings()
            ' The views, markup extensions and rules resolve the host's view factory and the strings from the container.
            Dim viewFactory = GetService(Of IViewFactory)()
            If viewFactory IsNot Nothing Then Global.Microsoft.Practices.Unity.UnityContainerExtensions.RegisterInstance(EnterpriseLibrary.Unity.CurrentContainer, viewFactory)
            If Not String.IsNullOrEmpty(StringResourcePath) Then
                Dim resource As New StringResource()
                resource.Load(Path.Combine(Path.GetDirectoryName(Me.GetType().Assembly.Location), StringResourcePath))
                _translationProvider = resource
                Global.Microsoft.Practices.Unity.UnityContainerExtensions.RegisterInstance(Of ITranslationProvider)(EnterpriseLibrary.Unity.CurrentContainer, resource)
            End If
            _license = CreateLicense()
            _presenter = CreatePresenter()
        End Sub

        ''' <summary>
        ''' Disposes the presenter and checks the license in.
        ''' </summary>
        Public Overridable Sub TerminateServices() Implements IApplication.TerminateServices
            If _presenter IsNot Nothing Then
                _presenter.Dispose()
                _presenter = Nothing
            End If
            If _license IsNot Nothing AndAlso _license.IsValid Then
                _license.Checkin()
            End If
        End Sub

        Public Overridable Function GetService(Of T)() As T
            For Each service As Object In New Object() {Me, _translationProvider, _settings, _presenter}
                If TypeOf service Is T Then Return CType(service, T)
            Next
            If _host IsNot Nothing AndAlso Not GetType(T).IsValueType Then
                Dim method = GetType(IApplicationHost).GetMethod(NameOf(IApplicationHost.GetService)).MakeGenericMethod(GetType(T))
                Return CType(method.Invoke(_host, Nothing), T)
            End If
            Return Nothing
        End Function

        Private Function GetServiceOfClass(Of T As Class)() As T Implements SolbeLia.Interfaces.Application.IServiceContainer.GetService
            Return GetService(Of T)()
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso _activeMode IsNot Nothing Then
                _activeMode.Dispose()
                _activeMode = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

#End Region

#Region "Help, about and exceptions"

        Public Function CreateAboutDialog() As IUserInterface Implements IApplication.CreateAboutDialog
            Dim factory = GetService(Of IUserInterfaceFactory)()
            If factory Is Nothing Then Return Nothing
            Return factory.CreateUserInterface(UserInterfaceType.Dialog)
        End Function

        ''' <summary>
        ''' The help is a file that exists or an online address.
        ''' </summary>
        Public Function CanShowHelp() As Boolean Implements IApplication.CanShowHelp
            Return Not String.IsNullOrEmpty(HelpFileName) AndAlso (File.Exists(HelpFileName) OrElse HelpFileName.StartsWith(Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub ShowHelp() Implements IApplication.ShowHelp
            If CanShowHelp() Then Process.Start(HelpFileName)
        End Sub

        ''' <summary>
        ''' Logs the exception and shows it in the exception dialog when the host offers user
        ''' interfaces.
        ''' </summary>
        Public Overridable Sub ShowExceptionDialog(ex As Exception, includeInnerExceptions As Boolean) Implements IApplication.ShowExceptionDialog
            If ex Is Nothing Then Return
            LogError(TranslateExceptionMessage(ex, includeInnerExceptions))
            Dim factory = GetService(Of IUserInterfaceFactory)()
            If factory Is Nothing Then Return
            Dim dialog = factory.CreateUserInterface(UserInterfaceType.Dialog)
            If dialog Is Nothing Then Return
            Using presenter As New ExceptionDialogPresenter(Me, ex, includeInnerExceptions, New CloseUserInterfaceCommand(Me, dialog))
                dialog.View = presenter.CreateView()
                dialog.Show(True)
            End Using
        End Sub

        ''' <summary>
        ''' The exception's message, followed by those of its inner exceptions when asked.
        ''' </summary>
        Public Function TranslateExceptionMessage(ex As Exception, includeInnerExceptions As Boolean) As String
            Dim text As New Text.StringBuilder(ex.Message)
            Dim inner = ex.InnerException
            While includeInnerExceptions AndAlso inner IsNot Nothing
                text.AppendLine()
                text.Append(inner.Message)
                inner = inner.InnerException
            End While
            Return text.ToString()
        End Function

        Protected Overridable Sub DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs)
            LogError(TranslateExceptionMessage(e.Exception, True))
        End Sub

#End Region

#Region "Tasks"

        Public Property IsPaused As Boolean
            Get
                Return _isPaused
            End Get
            Set(value As Boolean)
                If _isPaused <> value Then
                    _isPaused = value
                    OnPropertyChanged(NameOf(IsPaused))
                End If
            End Set
        End Property

        Public Sub EnqueueTask(callback As TaskDelegate, description As String, Optional completed As Action = Nothing, Optional failed As Action(Of Exception) = Nothing, Optional isCancellable As Boolean = False, Optional runsInBackground As Boolean = False)
            Dim newTask As New Task(callback, description, completed, failed, isCancellable, runsInBackground)
            _taskQueue.Items.Enqueue(newTask)
            RaiseEvent TaskEnqueued(Me, New TaskEventArgs(newTask))
        End Sub

        ''' <summary>
        ''' Cancels every queued task, then queues this one.
        ''' </summary>
        Public Sub CancelAndEnqueueTask(callback As TaskDelegate, description As String, Optional completed As Action = Nothing, Optional failed As Action(Of Exception) = Nothing)
            CancelAllTasks()
            EnqueueTask(callback, description, completed, failed)
        End Sub

        Public Sub CancelAllTasks()
            For Each queued In _taskQueue.Items.ToArray()
                queued.Cancel()
            Next
        End Sub

        Public Function EnumerateTasks() As IEnumerable(Of Task)
            Return _taskQueue.Items.ToArray()
        End Function

        Private Sub Execute(current As Task)
            Try
                current.Execute()
            Finally
                RaiseEvent TaskExecuted(Me, New TaskEventArgs(current))
            End Try
        End Sub

        ''' <summary>
        ''' Runs the queued tasks in order, including those they queue, unless paused.
        ''' </summary>
        Public Sub RunPendingTasks()
            If IsPaused Then Return
            For Each current In GetQueuedTasks()
                Execute(current)
                If IsPaused Then Exit For
            Next
        End Sub

        ''' <summary>
        ''' Runs the next queued task, also while paused.
        ''' </summary>
        Public Sub RunSingleTask()
            Dim current As Task = Nothing
            If _taskQueue.Items.TryDequeue(current) Then Execute(current)
        End Sub

        ''' <summary>
        ''' Processes the pending dispatcher work of the current thread.
        ''' </summary>
        Public Shared Sub DoEvents()
            Dim frame As New DispatcherFrame()
            Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New Action(Sub() frame.Continue = False))
            Dispatcher.PushFrame(frame)
        End Sub

#End Region

#Region "ILogger and feeds"

        Private Shared Function Format(message As String, args As Object()) As String
            If args Is Nothing OrElse args.Length = 0 Then Return message
            Return String.Format(message, args)
        End Function

        Public Sub LogInformation(message As String, ParamArray args() As Object) Implements ILogger.LogInformation
            Trace.TraceInformation(Format(message, args))
        End Sub

        Public Sub LogWarning(message As String, ParamArray args() As Object) Implements ILogger.LogWarning
            Trace.TraceWarning(Format(message, args))
        End Sub

        Public Sub LogVerbose(message As String, ParamArray args() As Object) Implements ILogger.LogVerbose
            Trace.WriteLine(Format(message, args))
        End Sub

        Public Sub LogError(message As String, ParamArray args() As Object) Implements ILogger.LogError
            Trace.TraceError(Format(message, args))
        End Sub

        ''' <summary>
        ''' Passes a feed to the observers of the application, the host among them.
        ''' </summary>
        Public Sub SubmitFeed(feed As IFeed)
            NotifyOnNext(feed)
        End Sub

        Public Sub SubmitInfo(source As Object, message As String, ParamArray args() As Object)
            Dim text = Format(message, args)
            LogInformation(text)
            SubmitFeed(New FeedBase(text, source, TraceLevel.Info))
        End Sub

        Public Sub SubmitError(source As Object, message As String, ParamArray args() As Object)
            Dim text = Format(message, args)
            LogError(text)
            SubmitFeed(New FeedBase(text, source, TraceLevel.Error))
        End Sub

#End Region

    End Class

End Namespace
