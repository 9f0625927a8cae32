Imports System.IO
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks

''' <summary>
''' The add-in's part for the document jobs' tests: the SOLIDWORKS stand-in as the running CAD system and the
''' program's own service container (044 Services: the CAD session and the Document Manager contexts).
''' </summary>
Public NotInheritable Class DocumentJobsHost
    Implements IApplicationHost

    Public ReadOnly SolidWorks As New SldWorks()
    Public ReadOnly Application As SolbeLia.ObveVik.Application
    Private ReadOnly _services As SolbeLia.ObveVik.Services

    Public Event Closing As EventHandler Implements IApplicationHost.Closing

    Public Sub New()
        Application = New SolbeLia.ObveVik.Application(Me)
        _services = New SolbeLia.ObveVik.Services(SolidWorks, Application)
        Application.InitializeServices()
    End Sub

    ''' <summary>The application with a profile of Data/DocumentJobs loaded, as the add-in starts with its active profile.</summary>
    Public Shared Function WithProfile(Optional profile As String = "Jobs.cwpx") As DocumentJobsHost
        Dim host As New DocumentJobsHost()
        host.Application.ActivateProfile(DataPath(profile), False, False)
        Return host
    End Function

    Public Shared Function DataPath(name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DocumentJobs", name)
    End Function

    ''' <summary>A folder of its own for a test's documents.</summary>
    Public Shared Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "obvevik-jobs-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
        Get
            Return ApplicationHostType.AddIn
        End Get
    End Property

    Public ReadOnly Property HWnd As Integer Implements IApplicationHost.HWnd
        Get
            Return 0
        End Get
    End Property

    Public Sub InitializeServices() Implements IApplicationHost.InitializeServices
    End Sub

    Public Sub TerminateServices() Implements IApplicationHost.TerminateServices
        _services.Dispose()
    End Sub

    Public Sub Close() Implements IApplicationHost.Close
        RaiseEvent Closing(Me, EventArgs.Empty)
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        Return _services.GetService(Of T)()
    End Function

    Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        Return True
    End Function

    Private ReadOnly _idleCallbacks As New List(Of Action)

    ''' <summary>The host's idle time: the callbacks set until now run once, as the CAD system calls them when idle.</summary>
    Public Sub RunIdle()
        For Each callback In _idleCallbacks.ToArray()
            callback()
        Next
    End Sub

    Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
        _idleCallbacks.Add(callback)
        Return System.Reactive.Disposables.Disposable.Create(Sub() _idleCallbacks.Remove(callback))
    End Function

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
    End Sub

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

End Class
