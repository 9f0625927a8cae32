Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application

''' <summary>
''' The host of ObveVik run from the command line: it offers the modes of the application's
''' assembly and of the modes assemblies beside it, the document contexts and the licence manager,
''' no views and no windows. Feeds are written to the console; errors are counted.
''' </summary>
Public Class ConsoleHost
    Implements IApplicationHost

    Private _modeFactory As CallingAssemblyModeFactory
    Private _licenseManager As SolbeLia.Security.RepriseImplementation.LicenseManager
    Private _services As SolbeLia.ObveVik.Services
    Private _failures As Integer

    Public Property Application As SolbeLia.ObveVik.Application

    ''' <summary>
    ''' The number of errors reported so far (feeds are only written out: the sequencer's notices
    ''' come at error level too).
    ''' </summary>
    Public ReadOnly Property Failures As Integer
        Get
            Return _failures
        End Get
    End Property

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

    ''' <summary>
    ''' The document contexts (files through the Document Manager; the CAD session once one runs),
    ''' vaults and material databases, as the add-in has them.
    ''' </summary>
    Public Sub InitializeServices() Implements IApplicationHost.InitializeServices
        _services = New SolbeLia.ObveVik.Services(Application, New SolbeLia.ObveVik.ServiceOptions With {.UseFileSystem = True})
    End Sub

    Public Sub TerminateServices() Implements IApplicationHost.TerminateServices
        If _services IsNot Nothing Then
            _services.Dispose()
            _services = Nothing
        End If
        If _licenseManager IsNot Nothing Then
            _licenseManager.Dispose()
            _licenseManager = Nothing
        End If
    End Sub

    Public Sub Close() Implements IApplicationHost.Close
        RaiseEvent Closing(Me, New CancelEventArgs())
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        If GetType(T) Is GetType(IApplicationHost) Then
            Return CType(CObj(Me), T)
        ElseIf GetType(T) Is GetType(IApplicationModeFactory) Then
            If _modeFactory Is Nothing Then
                _modeFactory = New CallingAssemblyModeFactory(Application, GetType(SolbeLia.ObveVik.ModeAssemblyAttribute))
                _modeFactory.Initialize(HostType.ToString())
            End If
            Return CType(CObj(_modeFactory), T)
        ElseIf GetType(T) Is GetType(ILicenseManager) Then
            If _licenseManager Is Nothing Then
                _licenseManager = New SolbeLia.Security.RepriseImplementation.LicenseManager()
                Dim settings = Application?.Settings
                If settings IsNot Nothing Then _licenseManager.Initialize(settings.LicenseFileDirectoryName, settings.ActivationServerUri)
            End If
            Return CType(CObj(_licenseManager), T)
        End If
        Return _services?.GetService(Of T)()
    End Function

    ''' <summary>
    ''' The rule of the add-in's mode menu: a mode it offers whatever the licence, or any mode with a
    ''' valid licence (or none). A refused mode is reported as an error.
    ''' </summary>
    Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        Dim license = Application?.License
        If SolbeLia.ObveVik.SolidWorksAddinMenu.AlwaysExecutableModes.Contains(descriptor.ModeType) OrElse license Is Nothing OrElse license.IsValid Then Return True
        OnError(New InvalidOperationException($"The licence is not valid: {descriptor.ModeType.Name} can't be activated."))
        Return False
    End Function

    ''' <summary>
    ''' A console has no idle loop: the callback runs once, at once.
    ''' </summary>
    Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
        callback()
        Return New CancellationDisposable()
    End Function

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
        Console.WriteLine(value.Message)
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
        Threading.Interlocked.Increment(_failures)
        Console.Error.WriteLine([error].Message)
    End Sub

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

    Private NotInheritable Class CancellationDisposable
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Class
