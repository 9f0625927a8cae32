Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

''' <summary>
''' A standalone host for the Profile Editor as ProfileEditor.exe has it, without windows or views:
''' the program's mode factory and the licence manager of the Reprise stand-in (which refuses).
''' </summary>
Public Class EditorHost
    Implements IApplicationHost

    Private _licenseManager As SolbeLia.Security.RepriseImplementation.LicenseManager

    Public ReadOnly Property Errors As New List(Of Exception)

    Private _modeFactory As Global.ProfileEditor.ProfileEditorModeFactory

    Public Property Application As SolbeLia.ProfileEditor.Application

    Public ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
        Get
            Return ApplicationHostType.Standalone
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
    End Sub

    Public Sub Close() Implements IApplicationHost.Close
        RaiseEvent Closing(Me, New CancelEventArgs())
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        If GetType(T) Is GetType(IApplicationHost) Then Return CType(CObj(Me), T)
        If GetType(T) Is GetType(IApplicationModeFactory) Then
            If _modeFactory Is Nothing Then
                _modeFactory = New Global.ProfileEditor.ProfileEditorModeFactory(Application)
                _modeFactory.Initialize(String.Empty)
            End If
            Return CType(CObj(_modeFactory), T)
        End If
        If GetType(T) Is GetType(ILicenseManager) Then
            If _licenseManager Is Nothing Then _licenseManager = New SolbeLia.Security.RepriseImplementation.LicenseManager()
            Return CType(CObj(_licenseManager), T)
        End If
        Return Nothing
    End Function

    Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        Return True
    End Function

    Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
        Return New NoIdle()
    End Function

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
        Errors.Add([error])
    End Sub

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

    Private NotInheritable Class NoIdle
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Class
