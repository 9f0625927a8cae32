' Base for presenter objects that expose IsEnabled and IsVisible and report changes through
' PropertyChanged. The constructor captures the dispatcher of the creating thread.
' OnPropertyChanged raises the event directly on that thread and otherwise queues itself there, so
' handlers run on the creating thread. DoEvents runs a nested dispatcher loop until pending work
' above Background priority is processed, and disposal only records a flag that derived classes
' build on.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Threading
Imports System.Security.Permissions

Public Class ExcelPresenterBase
    Implements IPresenter

    Private _dispatcher As Dispatcher
    Private _isEnabled As Boolean = True
    Private _isVisible As Boolean = True

    Protected Sub New()
        ' Dispatcher.CurrentDispatcher belongs to the constructing thread, creating one if needed,
        ' so presenters should be created on the thread that must receive PropertyChanged.
        _dispatcher = Dispatcher.CurrentDispatcher
    End Sub

    Public ReadOnly Property Dispatcher() As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property

    Public Overridable Property IsEnabled() As Boolean Implements IPresenter.IsEnabled
        Get
            Return _isEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Comparing first means assigning the current value raises no event.
            If _isEnabled <> value Then
                _isEnabled = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsEnabled"))
            End If
        End Set
    End Property

    Public Property IsVisible() As Boolean Implements IPresenter.IsVisible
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
        ' Compares thread identity; any other thread must go through the dispatcher.
        If _dispatcher.Thread Is Thread.CurrentThread Then
            Return True
        End If
        Return False
    End Function

    Protected Overridable Sub OnPropertyChanged(ByVal e As PropertyChangedEventArgs)
        If (CheckAccess()) Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            ' BeginInvoke queues this same method on the dispatcher thread, where CheckAccess
            ' succeeds and the event is raised; the caller does not wait, so handlers may run
            ' after the setter returns.
            Me._dispatcher.BeginInvoke(New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
        End If
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    <SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)> _
    Protected Sub DoEvents()
        Dim frame As New DispatcherFrame()
        ' ExitFrame is queued at Background priority, so it runs only after the queued work of
        ' higher priority has been processed.
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
        ' PushFrame blocks in a nested message loop until ExitFrame sets Continue to False.
        Dispatcher.PushFrame(frame)
    End Sub

    Private Function ExitFrame(ByVal f As Object) As Object
        CType(f, DispatcherFrame).Continue = False

        Return Nothing
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Private _disposedValue As Boolean        ' To detect redundant calls
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me._disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
        End If
        ' Only the flag is set here; RangePresenter overrides this to release its COM range.
        Me._disposedValue = True
    End Sub

#Region " IDisposable Support "
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
