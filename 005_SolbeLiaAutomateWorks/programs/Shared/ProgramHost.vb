Imports System.ComponentModel
Imports System.Windows.Interop
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security

''' <summary>
''' The host of an AutomateWorks program of its own (stand-alone, worker or command line): it offers
''' the modes of the application's assembly, the views of the given filter found next to the
''' program, WPF windows, the licence manager and, once InitializeServices made them, the CAD
''' services. A console host offers no views and no windows.
''' Feeds are traced; the failures among them are counted.
''' </summary>
Public Class ProgramHost
    Implements IApplicationHost

    Private ReadOnly _hostType As ApplicationHostType
    Private ReadOnly _viewFilter As String
    Private _viewFactory As SolbeLia.Wpf.ViewFactory
    Private _modeFactory As CallingAssemblyModeFactory
    Private _licenseManager As SolbeLia.Security.RepriseImplementation.LicenseManager
    Private _userInterfaceFactory As WindowUserInterfaceFactory
    Private _failures As Integer
    Private _services As Services

    Public Sub New(hostType As ApplicationHostType, viewFilter As String)
        _hostType = hostType
        _viewFilter = viewFilter
    End Sub

    Public Property Application As SolbeLia.AutomateWorks.Application

    ''' <summary>
    ''' The number of feeds at error level (failed steps) so far.
    ''' </summary>
    Public ReadOnly Property Failures As Integer
        Get
            Return _failures
        End Get
    End Property

    Public ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
        Get
            Return _hostType
        End Get
    End Property

    Public ReadOnly Property HWnd As Integer Implements IApplicationHost.HWnd
        Get
            Return 0
        End Get
    End Property

    Public Event Closing As EventHandler Implements IApplicationHost.Closing

    Public Sub InitializeServices() Implements IApplicationHost.InitializeServices
        _services = New Services(Application)
    End Sub

    Public Sub TerminateServices() Implements IApplicationHost.TerminateServices
        _services?.Dispose()
        _services = Nothing
        If _licenseManager IsNot Nothing Then
            _licenseManager.Dispose()
            _licenseManager = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Closes the program unless a Closing handler cancels.
    ''' </summary>
    Public Sub Close() Implements IApplicationHost.Close
        Dim e As New CancelEventArgs()
        RaiseEvent Closing(Me, e)
        If Not e.Cancel Then System.Windows.Application.Current?.Shutdown()
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        If GetType(T) Is GetType(IApplicationHost) Then
            Return CType(CObj(Me), T)
        ElseIf GetType(T) Is GetType(IApplicationModeFactory) Then
            If _modeFactory Is Nothing Then
                _modeFactory = New CallingAssemblyModeFactory(Application)
                _modeFactory.Initialize(_hostType.ToString())
            End If
            Return CType(CObj(_modeFactory), T)
        ElseIf GetType(T) Is GetType(ILicenseManager) Then
            If _licenseManager Is Nothing Then
                _licenseManager = New SolbeLia.Security.RepriseImplementation.LicenseManager()
                Dim settings = Application?.Settings
                If settings IsNot Nothing Then _licenseManager.Initialize(settings.LicenseFileDirectoryName, settings.ActivationServerUri)
            End If
            Return CType(CObj(_licenseManager), T)
        ElseIf _hostType = ApplicationHostType.Console Then
            Return Nothing
        ElseIf GetType(T) Is GetType(IViewFactory) Then
            If _viewFactory Is Nothing Then
                _viewFactory = New SolbeLia.Wpf.ViewFactory(GetType(ProgramHost).Assembly, _viewFilter)
                Dim theme = Application?.Settings?.Theme
                _viewFactory.Initialize(If(String.IsNullOrEmpty(theme), "Light", theme))
            End If
            Return CType(CObj(_viewFactory), T)
        ElseIf GetType(T) Is GetType(IUserInterfaceFactory) Then
            If _userInterfaceFactory Is Nothing Then _userInterfaceFactory = New WindowUserInterfaceFactory()
            Return CType(CObj(_userInterfaceFactory), T)
        End If
        Return _services?.GetService(Of T)()
    End Function

    Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        Return True
    End Function

    ''' <summary>
    ''' The callback runs whenever the dispatcher of this thread is idle, until the result is
    ''' disposed.
    ''' </summary>
    Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
        Return New IdleCallback(callback)
    End Function

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
        If value.Level = TraceLevel.Error Then Threading.Interlocked.Increment(_failures)
        Trace.WriteLine(value.Message)
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
        Trace.TraceError([error].ToString())
    End Sub

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

    Private NotInheritable Class IdleCallback
        Implements IDisposable

        Private ReadOnly _callback As Action

        Public Sub New(callback As Action)
            _callback = callback
            AddHandler ComponentDispatcher.ThreadIdle, AddressOf OnIdle
        End Sub

        Private Sub OnIdle(sender As Object, e As EventArgs)
            _callback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler ComponentDispatcher.ThreadIdle, AddressOf OnIdle
        End Sub
    End Class

    ''' <summary>
    ''' The main window is a plain WPF window.
    ''' </summary>
    Private NotInheritable Class WindowUserInterfaceFactory
        Inherits SolbeLia.Wpf.UserInterfaceFactory

        Protected Overrides Function DoCreateUserInterface(userInterfaceType As UserInterfaceType, parameters As Object()) As IUserInterface
            If userInterfaceType = UserInterfaceType.RibbonWindow Then Return New SolbeLia.Wpf.WindowUserInterface()
            Return MyBase.DoCreateUserInterface(userInterfaceType, parameters)
        End Function
    End Class

End Class
