Imports System.ComponentModel
Imports System.Windows.Interop
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application

''' <summary>
''' The standalone host of the Profile Editor: it offers the modes of the editor, the views found
''' next to the program, WPF windows and the licence manager, and runs the application's idle work
''' when the dispatcher is idle.
''' </summary>
Public Class ProfileEditorHost
    Implements IApplicationHost

    Private _viewFactory As SolbeLia.Wpf.ViewFactory
    Private _modeFactory As ProfileEditorModeFactory
    Private _licenseManager As SolbeLia.Security.RepriseImplementation.LicenseManager
    Private ReadOnly _userInterfaceFactory As New WindowUserInterfaceFactory()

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

    ''' <summary>
    ''' Closes the program unless a Closing handler cancels.
    ''' </summary>
    Public Sub Close() Implements IApplicationHost.Close
        Dim e As New CancelEventArgs()
        RaiseEvent Closing(Me, e)
        If Not e.Cancel Then System.Windows.Application.Current?.Shutdown()
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        If GetType(T) Is GetType(IApplicationHost) Then Return CType(CObj(Me), T)
        If GetType(T) Is GetType(IViewFactory) Then
            If _viewFactory Is Nothing Then
                _viewFactory = New SolbeLia.Wpf.ViewFactory(GetType(ProfileEditorHost).Assembly, String.Empty)
                Dim theme = If(Application?.Settings?.Theme, "Light")
                _viewFactory.Initialize(If(String.IsNullOrEmpty(theme), "Light", theme))
            End If
            Return CType(CObj(_viewFactory), T)
        ElseIf GetType(T) Is GetType(IApplicationModeFactory) Then
            If _modeFactory Is Nothing Then
                _modeFactory = New ProfileEditorModeFactory(Application)
                _modeFactory.Initialize(String.Empty)
            End If
            Return CType(CObj(_modeFactory), T)
        ElseIf GetType(T) Is GetType(IUserInterfaceFactory) Then
            Return CType(CObj(_userInterfaceFactory), T)
        ElseIf GetType(T) Is GetType(ILicenseManager) Then
            If _licenseManager Is Nothing Then
                _licenseManager = New SolbeLia.Security.RepriseImplementation.LicenseManager()
                Dim settings = Application?.Settings
                If settings IsNot Nothing Then _licenseManager.Initialize(settings.LicenseFileDirectoryName, settings.ActivationServerUri)
            End If
            Return CType(CObj(_licenseManager), T)
        End If
        Return Nothing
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

''' <summary>
''' The modes of the Profile Editor: the classes marked with ModeAttribute in its assembly, and the
''' licence activation mode.
''' </summary>
Public Class ProfileEditorModeFactory
    Implements IApplicationModeFactory

    Private ReadOnly _application As IApplication
    Private ReadOnly _modeTypes As New List(Of Type)
    Private _filter As String

    Public Sub New(application As IApplication)
        _application = application
    End Sub

    Public ReadOnly Property Filter As String Implements IApplicationModeFactory.Filter
        Get
            Return _filter
        End Get
    End Property

    Public Sub Initialize(filter As String) Implements IApplicationModeFactory.Initialize
        _filter = filter
        Dim types As Type()
        Try
            types = _application.GetType().Assembly.GetTypes()
        Catch ex As Reflection.ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        For Each modeType In types.Concat({GetType(ActivationMode)})
            Try
                If modeType.IsAbstract OrElse Not GetType(IApplicationMode).IsAssignableFrom(modeType) Then Continue For
            Catch ex As TypeLoadException
                ' Types over a framework the runtime lacks (workflow designers) can't be offered.
                Continue For
            End Try
            If Not modeType.GetCustomAttributes(GetType(ModeAttribute), False).Any() Then Continue For
            If Not _modeTypes.Contains(modeType) Then _modeTypes.Add(modeType)
        Next
    End Sub

    Public Function GetAvailableModes() As IApplicationModeDescriptor() Implements IApplicationModeFactory.GetAvailableModes
        Return _modeTypes.Select(Function(t) CType(New ApplicationModeDescriptor(_application, t), IApplicationModeDescriptor)).ToArray()
    End Function

    Public Function CreateMode(descriptor As IApplicationModeDescriptor) As IApplicationMode Implements IApplicationModeFactory.CreateMode
        If Not _modeTypes.Contains(descriptor.ModeType) Then Return Nothing
        Return CType(Activator.CreateInstance(descriptor.ModeType, _application), IApplicationMode)
    End Function

End Class
