Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

''' <summary>
''' A console host for the ObveVik application, as a standalone run has it: no windows and no
''' views, the licence manager of the Reprise stand-in (which refuses), and the feeds it is sent
''' kept for the test to read.
''' </summary>
Public Class ProfileJobsHost
    Implements IApplicationHost

    Private _licenseManager As SolbeLia.Security.RepriseImplementation.LicenseManager
    Private _services As SolbeLia.ObveVik.Services

    ''' <summary>
    ''' The application hosted; its document contexts (the file system only) are made on first use.
    ''' </summary>
    Public Property Application As SolbeLia.ObveVik.Application

    Public ReadOnly Property Feeds As New List(Of IFeed)
    Public ReadOnly Property Errors As New List(Of Exception)

    Public ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
        Get
            Return ApplicationHostType.Console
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
        If _licenseManager IsNot Nothing Then
            _licenseManager.Dispose()
            _licenseManager = Nothing
        End If
        If _services IsNot Nothing Then
            _services.Dispose()
            _services = Nothing
        End If
    End Sub

    Public Sub Close() Implements IApplicationHost.Close
        RaiseEvent Closing(Me, New CancelEventArgs())
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        If GetType(T) Is GetType(IApplicationHost) Then Return CType(CObj(Me), T)
        If GetType(T) Is GetType(ILicenseManager) Then
            If _licenseManager Is Nothing Then _licenseManager = New SolbeLia.Security.RepriseImplementation.LicenseManager()
            Return CType(CObj(_licenseManager), T)
        End If
        If Application Is Nothing Then Return Nothing
        If _services Is Nothing Then _services = New SolbeLia.ObveVik.Services(Application, New SolbeLia.ObveVik.ServiceOptions With {.UseFileSystem = True})
        Return _services.GetService(Of T)()
    End Function

    Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        Return True
    End Function

    Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
        Return System.Reactive.Disposables.Disposable.Empty
    End Function

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
        Feeds.Add(value)
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
        Errors.Add([error])
    End Sub

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

End Class
