' Base class for presenters. It captures the Dispatcher of the thread that constructs it and makes
' sure PropertyChanged is raised on that thread: a call from any other thread is queued there with
' BeginInvoke. IsEnabled and IsVisible raise the event only when their value actually changes.
' DoEvents lets queued dispatcher work run before it returns. Disposal only sets the flag that
' IsDisposed reports.
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Threading
Imports System.Windows.Threading

Public Class PresenterBase
    Implements INotifyPropertyChanged
    Implements IDisposable

    Protected Sub New()
        ' Dispatcher.CurrentDispatcher belongs to the calling thread, so constructing on the UI
        ' thread is what ties events to it.
        _Dispatcher = Dispatcher.CurrentDispatcher
    End Sub

    Private _Dispatcher As Dispatcher

    Public ReadOnly Property Dispatcher() As Dispatcher
        Get
            Return _Dispatcher
        End Get
    End Property


    Private _isEnabled As Boolean = True
    Public Overridable Property IsEnabled() As Boolean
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
    Public Property IsVisible() As Boolean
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

    Protected Function CheckAccess() As Boolean
        If Dispatcher.Thread Is Thread.CurrentThread Then
            Return True
        Else
            Return False
        End If
    End Function

    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If CheckAccess() Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            ' This is asynchronous: it returns before the handlers run, and the same args object
            ' is delivered on the dispatcher thread later.
            Dispatcher.BeginInvoke(New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
        End If
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    <SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Protected Sub DoEvents()
        ' The frame is ended by a Background-priority operation, so PushFrame returns only after
        ' queued work of higher priority has been processed.
        Dim frame As DispatcherFrame = New DispatcherFrame
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
        Dispatcher.PushFrame(frame)
    End Sub

    Private Function ExitFrame(ByVal f As Object) As Object
        CType(f, DispatcherFrame).Continue = False

        Return Nothing
    End Function

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _disposedValue As Boolean

    ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not _disposedValue Then
        End If
        ' The flag is set on the first call and stays True; subclasses override Dispose(Boolean)
        ' to free their own resources.
        _disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
