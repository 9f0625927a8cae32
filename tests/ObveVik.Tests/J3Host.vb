Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace J3

    ''' <summary>
    ''' Plays the add-in's part for the table export, batch export and workflow tests: it hands out a
    ''' factory of the core's document modes, a CAD watchdog that only keeps its switch and the
    ''' document context service with no CAD session open, and keeps the feeds the application
    ''' passes on. It offers no licence manager, so the application's licence is missing.
    ''' </summary>
    Friend Class TestHost
        Implements IApplicationHost

        Public Property ModeFactory As IApplicationModeFactory
        Public ReadOnly Property Watchdog As New TestWatchdog()

        ''' <summary>The CAD's document contexts; none is open, so there is no active document.</summary>
        Public ReadOnly Property DocumentContexts As New SolbeLia.Cad.DocumentContextService()
        Public ReadOnly Property Feeds As New List(Of IFeed)

        Public ReadOnly Property Errors As IEnumerable(Of String)
            Get
                SyncLock Feeds
                    Return Feeds.Where(Function(f) f.Level = TraceLevel.Error).Select(Function(f) f.Message).ToArray()
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
            Get
                Return ApplicationHostType.Standalone
            End Get
        End Property

        Public ReadOnly Property HWnd As Integer Implements IApplicationHost.HWnd

        Public Event Closing As EventHandler Implements IApplicationHost.Closing

        Public Sub InitializeServices() Implements IApplicationHost.InitializeServices
        End Sub

        Public Sub TerminateServices() Implements IApplicationHost.TerminateServices
        End Sub

        Public Sub Close() Implements IApplicationHost.Close
        End Sub

        Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
            For Each service As Object In New Object() {Me, ModeFactory, Watchdog, DocumentContexts}
                If TypeOf service Is T Then Return DirectCast(service, T)
            Next
            Return Nothing
        End Function

        Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
            Return True
        End Function

        Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
            Return New MemoryStream()
        End Function

        Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
            SyncLock Feeds
                Feeds.Add(value)
            End SyncLock
        End Sub

        Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
        End Sub

        Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
        End Sub

        ''' <summary>
        ''' Creates the core application in this host, initializes it and activates the profile.
        ''' </summary>
        Public Shared Function Start(profileFileName As String) As SolbeLia.ObveVik.Application
            Dim host As New TestHost()
            Dim application As New SolbeLia.ObveVik.Application(host)
            host.ModeFactory = New ModeFactory(application)
            application.Subscribe(host)
            application.InitializeApplication()
            application.ActivateProfile(Path.Combine(DataFolder, profileFileName), False, True)
            Return application
        End Function

        Public Shared ReadOnly Property DataFolder As String
            Get
                Return Path.Combine(Path.GetDirectoryName(GetType(TestHost).Assembly.Location), "Data", "J3")
            End Get
        End Property

        Public Shared Function NewFolder() As String
            Dim folder = Path.Combine(Path.GetTempPath(), "obvevik-j3-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Return folder
        End Function

    End Class

    ''' <summary>
    ''' The document modes of the core assembly that these jobs run in (the whole assembly's types do
    ''' not load under Mono, where WPF and WF4 are missing).
    ''' </summary>
    Friend Class ModeFactory
        Implements IApplicationModeFactory

        Private ReadOnly _application As IApplication

        Public Sub New(application As IApplication)
            _application = application
        End Sub

        Public ReadOnly Property Filter As String Implements IApplicationModeFactory.Filter

        Public Sub Initialize(filter As String) Implements IApplicationModeFactory.Initialize
        End Sub

        Public Function GetAvailableModes() As IApplicationModeDescriptor() Implements IApplicationModeFactory.GetAvailableModes
            Return {GetType(SolbeLia.ObveVik.PropertiesMode), GetType(SolbeLia.ObveVik.PrintMode)}.
                Select(Function(t) CType(New ApplicationModeDescriptor(_application, t), IApplicationModeDescriptor)).ToArray()
        End Function

        Public Function CreateMode(descriptor As IApplicationModeDescriptor) As IApplicationMode Implements IApplicationModeFactory.CreateMode
            Return Nothing
        End Function

    End Class

    Friend Class TestWatchdog
        Implements SolbeLia.Interfaces.Cad.ICadWatchdog

        Public Property IsEnabled As Boolean = True Implements SolbeLia.Interfaces.Cad.ICadWatchdog.IsEnabled
        Public ReadOnly Property IsCadSessionAvailable As Boolean Implements SolbeLia.Interfaces.Cad.ICadWatchdog.IsCadSessionAvailable
        Public Property RevisionToUse As IComObjectRevision Implements SolbeLia.Interfaces.Cad.ICadWatchdog.RevisionToUse
        Public ReadOnly Property StartupCompleted As Threading.WaitHandle Implements SolbeLia.Interfaces.Cad.ICadWatchdog.StartupCompleted
        Public ReadOnly Property ShutdownCompleted As Threading.WaitHandle Implements SolbeLia.Interfaces.Cad.ICadWatchdog.ShutdownCompleted

        Public Function TryStartCadSession(maximizeWindow As Boolean) As Boolean Implements SolbeLia.Interfaces.Cad.ICadWatchdog.TryStartCadSession
            Return False
        End Function

        Public Function StartNewContext(hidden As Boolean, maximizeWindow As Boolean, windowWidth As Integer, windowHeight As Integer, previousContext As SolbeLia.Interfaces.Cad.IDocumentContext) As SolbeLia.Interfaces.Cad.IDocumentContext Implements SolbeLia.Interfaces.Cad.ICadWatchdog.StartNewContext
            Return previousContext
        End Function

        Public Sub ShutDownCadSession() Implements SolbeLia.Interfaces.Cad.ICadWatchdog.ShutDownCadSession
        End Sub

        Public Function DisableAddins() As IEnumerable(Of String) Implements SolbeLia.Interfaces.Cad.ICadWatchdog.DisableAddins
            Return Enumerable.Empty(Of String)()
        End Function

        Public Sub EnableAddins(addins As IEnumerable(Of String)) Implements SolbeLia.Interfaces.Cad.ICadWatchdog.EnableAddins
        End Sub

    End Class

End Namespace
