Imports SolbeLia.Interfaces.Application
Imports System.Windows.Threading
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.ComponentModel
Imports System.Threading
Imports System.Security.Permissions

Public Class ExcelPresenterBase
    Implements IPresenter

#Region "private and protected properties"
    Private _dispatcher As Dispatcher
    Private _isEnabled As Boolean = True
    Private _isVisible As Boolean = True

    Public Event PropertyChanged As PropertyChangedEventHandler Implements IPresenter.PropertyChanged

    Private _disposedValue As Boolean

#End Region

#Region "constructors"
    ''' <summary>
    ''' This constractor sets the class dipatcher object to the current dispather
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New()
        ' Captures the constructing thread's dispatcher, so create presenters on the UI thread or
        ' notifications go to the wrong thread.
        _dispatcher = Dispatcher.CurrentDispatcher
    End Sub
#End Region

#Region "public properties"

#Region "excel related properties "
    ''' <summary>
    ''' Returns the class dispatcher 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Dispatcher() As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Gets or sets if the name is enabled.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property IsEnabled() As Boolean Implements IPresenter.IsEnabled
        Get
            Return _isEnabled
        End Get
        Set(ByVal value As Boolean)
            ' Notifies only on a real change; assigning the current value raises nothing.
            If _isEnabled <> value Then
                _isEnabled = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsEnabled"))
            End If
        End Set
    End Property


    ''' <summary>
    ''' Gets or sets if the name is visible.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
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

#End Region

#Region "public methods"

    ''' <summary>
    ''' Tests if the caller is running in the UI thread
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CheckAccess() As Boolean
        If Object.ReferenceEquals(Dispatcher.Thread, Thread.CurrentThread) Then
            Return True
        Else
            Return False
        End If
    End Function

    ' Virtual method to raise the PropertyChanged event.
    ' If running on a non-UI thread, switch to the UI thread.
    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        ' If running on a non-UI thread, switch to the UI thread.
        If CheckAccess() Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            ' Re-enters this method on the dispatcher thread asynchronously: the event fires after
            ' the setter returns and only when that thread pumps messages, so handlers read the
            ' field's value at that time.
            Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), e)
        End If
    End Sub

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        OnPropertyChanged(New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' Creates a new frame to process the message loop
    ''' </summary>
    ''' <remarks></remarks>
    <SecurityPermission(SecurityAction.Demand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Protected Sub DoEvents()
        ' Runs a nested message loop until the Background-priority callback clears Continue, so
        ' queued work of higher priority runs first. The callback and the frame both use the
        ' calling thread's dispatcher, not the one captured in the constructor.
        Dim frame As New DispatcherFrame()
        Dispatcher.CurrentDispatcher.BeginInvoke(DispatcherPriority.Background, New DispatcherOperationCallback(AddressOf ExitFrame), frame)
        Dispatcher.PushFrame(frame)
    End Sub

    Private Function ExitFrame(f As Object) As Object
        DirectCast(f, DispatcherFrame).Continue = False
        Return Nothing
    End Function
#End Region

#Region "iDisposable members"
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Nothing is held to release here; the flag only backs IsDisposed.
        If Not Me._disposedValue Then
        End If
        Me._disposedValue = True
    End Sub

    ' to stop consumers having to reason about Dispose .
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
    End Property
#End Region

    Public Function CreateView() As IView Implements IPresenter.CreateView
        Return Nothing
    End Function

    Public Function CreateView(filter As String) As IView Implements IPresenter.CreateView
        Return Nothing
    End Function

    Public ReadOnly Property ServiceContainer As IServiceContainer Implements IPresenter.ServiceContainer
        Get
            Return Nothing
        End Get
    End Property
End Class
