Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.SoveliaConnectorExtension

''' <summary>
''' The ObveVik application with its settings under a registry key of the test's own; its licence
''' and its modes come from the host as in the program.
''' </summary>
Public Class ObveVikTestApplication
    Inherits SolbeLia.ObveVik.Application

    Private ReadOnly _testSettings As IApplicationSettings

    Public Sub New(host As IApplicationHost, settings As IApplicationSettings)
        MyBase.New(host)
        _testSettings = settings
    End Sub

    Public Overrides Function CreateSettings() As IApplicationSettings
        Return _testSettings
    End Function

End Class

''' <summary>
''' Plays the add-in's part as the application's host: it offers the Sovelia connector mode and no
''' licence manager, so the application holds no licence.
''' </summary>
Public Class TestHost
    Implements IApplicationHost, IApplicationModeFactory

    Public Property Application As IApplication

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

    Public Event Closing As EventHandler Implements IApplicationHost.Closing

    Public Sub InitializeServices() Implements IApplicationHost.InitializeServices
    End Sub

    Public Sub TerminateServices() Implements IApplicationHost.TerminateServices
    End Sub

    Public Sub Close() Implements IApplicationHost.Close
        RaiseEvent Closing(Me, EventArgs.Empty)
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        Return TryCast(Me, T)
    End Function

    Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        Return True
    End Function

    Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
        Return Nothing
    End Function

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
    End Sub

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

    Public ReadOnly Property Filter As String Implements IApplicationModeFactory.Filter

    Public Sub Initialize(filter As String) Implements IApplicationModeFactory.Initialize
    End Sub

    Public Function GetAvailableModes() As IApplicationModeDescriptor() Implements IApplicationModeFactory.GetAvailableModes
        Return {New ApplicationModeDescriptor(Application, GetType(SoveliaConnectorMode))}
    End Function

    Public Function CreateMode(descriptor As IApplicationModeDescriptor) As IApplicationMode Implements IApplicationModeFactory.CreateMode
        Return Nothing
    End Function

End Class
