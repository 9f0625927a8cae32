Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Threading
Imports System.Windows.Threading

''' <summary>
''' Base for view presenters: change notification marshalled to the dispatcher of the constructing
''' thread, the shared IsEnabled and IsVisible flags, and the service container the presenter was
''' created with.
''' </summary>
Public Class PresenterBase
    Implements Interfaces.Application.IPresenter

    Private ReadOnly _serviceContainer As Interfaces.Application.IServiceContainer

    Private ReadOnly _dispatcher As Dispatcher

    Protected Sub New()
        Me.New(Nothing)
    End Sub

    Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
        _serviceContainer = serviceContainer
        _dispatcher = Dispatcher.CurrentDispatcher
    End Sub

    Public ReadOnly Property ServiceContainer As Interfaces.Application.IServiceContainer Implements Interfaces.Application.IPresenter.ServiceContainer
        Get
            Return _serviceContainer
        End Get
    End Property

    Public ReadOnly Property Dispatcher() As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property

    Private _isEnabled As Boolean = True
    Public Overridable Property IsEnabled() As Boolean Implements Interfaces.Application.IPresenter.IsEnabled
        Get
            Return _isEnabled
        End Get
        Set(ByVal value As Boolean)
            If _isEnabled <> value Then
                _isEnabled = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsEnabled"))
            End If
        End Set
    End Property

    Private _isVisible As Boolean = True
    Public Property IsVisible() As Boolean Implements Interfaces.Application.IPresenter.IsVisible
        Get
            Return _isVisible
        End Get
        Set(ByVal value As Boolean)
            If _isVisible <> value Then
                _isVisible = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsVisible"))
            End If
        End Set
    End Property

    Public Function CreateView() As Interfaces.Application.IView Implements Interfaces.Application.IPresenter.CreateView
        Return CreateView(Nothing)
    End Function

    ''' <summary>
    ''' The view comes from the IViewFactory of the service container; without a factory there is no view.
    ''' </summary>
    Public Overridable Function CreateView(filter As String) As Interfaces.Application.IView Implements Interfaces.Application.IPresenter.CreateView
        If _serviceContainer Is Nothing Then Return Nothing
        Dim factory = _serviceContainer.GetService(Of Interfaces.Application.IViewFactory)()
        If factory Is Nothing Then Return Nothing
        If filter Is Nothing Then Return factory.CreateView(Me)
        Return factory.CreateView(Me, filter)
    End Function

    Protected Function CheckAccess() As Boolean
        Return _dispatcher.Thread Is Thread.CurrentThread
    End Function

    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If CheckAccess() Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            _dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
        End If
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    <SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Protected Sub DoEvents()
        Dim frame As New DispatcherFrame
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
        Dispatcher.PushFrame(frame)
    End Sub

    Private Function ExitFrame(ByVal f As Object) As Object
        CType(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Private _disposedValue As Boolean

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    Protected Overridable Sub Dispose(disposing As Boolean)
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
