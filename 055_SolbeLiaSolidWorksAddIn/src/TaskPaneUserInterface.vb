' Hosts a WPF view inside a SolidWorks task pane and exposes it through the IUserInterface
' contract. Initialize builds the pane: it writes icon bitmaps from resources to temporary files
' and asks SolidWorks for a task pane view. It then either shows a locally created element host
' window by its handle, or lets SolidWorks create the host control from its GUID, and sets the
' current View as the host's child. Terminate tears all of this down and raises Terminated.
' Activations from the pane raise Activated at once, but deactivations wait 100 ms on a one-shot
' timer, and an activation inside that window cancels the pair so that neither event fires.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorksTools
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows.Threading
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf

Public Enum CommandItemState
    DeselectedAndDisabled
    Enabled
    Selected
    EnabledAndSelected
End Enum

<CLSCompliant(False)>
Public Class TaskPaneUserInterface
    Implements IUserInterface


    Private ReadOnly _parent As Object
    Private ReadOnly _createUsingNativeDotNet As Boolean
    Private ReadOnly _dispatcher As System.Windows.Threading.Dispatcher
    Private ReadOnly _solidWorks As SldWorks
    Private WithEvents _taskPaneView As TaskpaneView
    Private _elementHostControl As Forms.Controls.ElementHost2
    Private _elementHost As System.Windows.Forms.Integration.ElementHost
    Private _view As SolbeLia.Interfaces.Application.IView
    Public Event Terminated As EventHandler Implements IUserInterface.Terminated

    Private _applicationName As String
    Private _documentName As String
    Private _visible As Boolean
    Private _iconResourceKey As String
    Private _header As String
    Private _tooltip As String
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Event Activated As EventHandler Implements IUserInterface.Activated
    Public Event Deactivated As EventHandler Implements IUserInterface.Deactivated
    ''' <summary>
    ''' Captures the dispatcher of the calling thread, which OnPropertyChanged later marshals to. No
    ''' task pane is created here, so Initialize must run before Visible, Activate or the pane
    ''' notifications can do anything.
    ''' </summary>
    Friend Sub New(parent As Object, solidWorks As SldWorks, createUsingNativeDotNet As Boolean)

        _parent = parent
        _solidWorks = solidWorks
        _createUsingNativeDotNet = createUsingNativeDotNet
        _dispatcher = Dispatcher.CurrentDispatcher
    End Sub
    Public ReadOnly Property Parent As Object
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property CreateUsingNativeDotNet As Boolean
        Get
            Return _createUsingNativeDotNet
        End Get
    End Property
    Public ReadOnly Property Dispatcher As Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property
    Public ReadOnly Property SolidWorks As SldWorks
        Get
            Return _solidWorks
        End Get
    End Property
    Public ReadOnly Property TaskPaneView As TaskPaneView
        Get
            Return _taskPaneView
        End Get
    End Property
    ''' <summary>
    ''' True when the caller is on the thread whose dispatcher was captured at construction, and
    ''' OnPropertyChanged uses this to decide between raising the event directly and posting it.
    ''' </summary>
    Private Function VerifyAccess() As Boolean
        Return _dispatcher.Thread Is Thread.CurrentThread
    End Function
    Private Sub InitializeTaskPaneView()
        Trace.TraceInformation("Initializing Task Pane View", Me.GetType().Name)
        ' The handler is disposed in the Finally block whether creation succeeds or fails.
        Dim bitmapHandler As New BitmapHandler(_parent)
        Try

            Dim resourceKeys As List(Of String) = New List(Of String)
            ' Yields one key per size, with the size written as both width and height: a key of
            ' "Icons.Pane" gives "Icons.Pane.20x20.png" through "Icons.Pane.128x128.png".
            ' IconResourceKey must therefore be set before Initialize.
            Dim sizes() As Integer = {20, 32, 40, 64, 96, 128}
            For Each size As Integer In sizes
                resourceKeys.Add(String.Format("{0}.{1}x{1}.png", IconResourceKey, size))
            Next
            Dim fileNames As New List(Of String)
            For Each resourceKey As String In resourceKeys
                fileNames.Add(bitmapHandler.CreateTemporaryFileFromResourceBitmap(resourceKey))
            Next
            Trace.TraceInformation("Creating TaskPaneView...", Me.GetType().Name)
            ' The pane gets its icon files and ToolTip only at creation, so ToolTip must also be
            ' set before Initialize.
            _taskPaneView = _solidWorks.CreateTaskpaneView3(fileNames.ToArray(),
                                                            Me.ToolTip)

            If _taskPaneView Is Nothing Then
                Throw New TaskPaneViewInitilizationException("Failed to create task pane view")
            End If
            Trace.TraceInformation("Adding user control to TaskPaneView...", Me.GetType().Name)
            ' On the native path the control is built here and its window handle is passed to the
            ' pane. When IntPtr.Size is 8, in a 64-bit process, the Int64 overload is used.
            ' Otherwise SolidWorks creates the registered control from its GUID and returns it for
            ' casting.
            If _createUsingNativeDotNet Then

                _elementHostControl = New Forms.Controls.ElementHost2
                _elementHost = _elementHostControl.Instance
                Dim handle As IntPtr = Me.UserControl.Handle
                If IntPtr.Size = 8 Then
                    _taskPaneView.DisplayWindowFromHandlex64(handle.ToInt64())
                Else
                    _taskPaneView.DisplayWindowFromHandle(handle.ToInt32())
                End If
            Else
                _elementHostControl = CType(_taskPaneView.AddControl(
                        Forms.Controls.ElementHost2.Guid, String.Empty), Forms.Controls.ElementHost2)
                _elementHost = _elementHostControl.Instance
            End If
            ' Whatever view was assigned before Initialize becomes the hosted content, and later
            ' assignments go through the View setter.
            _elementHost.Child = Me._view
        Catch ex As Exception
            ' Every failure, including the null check above, reaches callers as
            ' TaskPaneControlCreationException with the original exception as its inner exception.
            Throw New TaskPaneControlCreationException($"Failed to create Task Pane View: {ex.Message}", ex)

        Finally
            bitmapHandler.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Reads the control back from the pane rather than from the cached field. It returns Nothing
    ''' before Initialize, after termination, or when the pane's control is not an ElementHost2.
    ''' </summary>
    Friend ReadOnly Property TaskPaneElementHostControl As Forms.Controls.ElementHost2
        Get
            If _taskPaneView Is Nothing Then
                Return Nothing
            End If
            Return TryCast(_taskPaneView.GetControl(), Forms.Controls.ElementHost2)
        End Get
    End Property
    Friend ReadOnly Property UserControl As Forms.Controls.ElementHost2
        Get
            Return _elementHostControl
        End Get
    End Property
    Friend ReadOnly Property ElementHost As System.Windows.Forms.Integration.ElementHost
        Get
            Return _elementHost
        End Get
    End Property

    ''' <summary>
    ''' Detaches the presenter and clears View first, which through its setter also empties the
    ''' host. A failed DeleteView is only traced, and the host controls are still disposed.
    ''' Exceptions are traced and swallowed so that Terminate still raises Terminated.
    ''' </summary>
    Private Sub CloseTaskPaneView()
        Trace.TraceInformation("Closing Task Pane View", Me.GetType().Name)
        Try
            If Me.View IsNot Nothing Then
                Me.View.Presenter = Nothing
            End If
            Me.View = Nothing
            If _taskPaneView IsNot Nothing Then
                Trace.TraceInformation("Deleting TaskPaneView...", Me.GetType().Name)
                If Not _taskPaneView.DeleteView() Then
                    Trace.TraceError("Failed to delete TaskPaneView!")
                End If

                _taskPaneView = Nothing

                _elementHostControl.Dispose()
                _elementHost.Dispose()
                _elementHostControl = Nothing
                _elementHost = Nothing
            End If
        Catch ex As Exception
            Trace.TraceError(ex.Message)
        End Try
    End Sub


    Private Function Show(modal As Boolean) As Boolean? Implements IUserInterface.Show
        Throw New NotImplementedException()
    End Function

    Private Function Show() As Boolean? Implements IUserInterface.Show
        Throw New NotImplementedException()
    End Function

    Public Property View() As SolbeLia.Interfaces.Application.IView Implements IUserInterface.View
        Get
            Return _view
        End Get
        Set(value As SolbeLia.Interfaces.Application.IView)
            _view = value
            If _elementHost IsNot Nothing Then
                _elementHost.Child = Me._view
            End If
        End Set
    End Property

    Sub Initialize() Implements IUserInterface.Initialize
        InitializeTaskPaneView()
    End Sub
    ''' <summary>
    ''' Terminated is raised even when cleanup failed, because CloseTaskPaneView swallows its
    ''' exceptions.
    ''' </summary>
    Sub Terminate() Implements IUserInterface.Terminate
        CloseTaskPaneView()
        OnTerminated(EventArgs.Empty)
    End Sub

    Protected Overridable Sub OnTerminated(e As EventArgs)
        RaiseEvent Terminated(Me, e)
    End Sub

    ''' <summary>
    ''' Each change rebuilds Header from both names: "App" with DocumentName "Part1" gives "App -
    ''' Part1", and with DocumentName unset it gives "App - ".
    ''' </summary>
    Public Property ApplicationName As String Implements IUserInterface.ApplicationName
        Get
            Return _applicationName
        End Get
        Set(value As String)
            _applicationName = value
            Header = $"{_applicationName} - {_documentName}"
        End Set
    End Property

    Public Property DocumentName As String Implements IUserInterface.DocumentName
        Get
            Return _documentName
        End Get
        Set(value As String)
            _documentName = value
            Header = $"{_applicationName} - {_documentName}"
        End Set
    End Property

    ''' <summary>
    ''' Calls straight into the pane, so it requires Initialize to have run.
    ''' </summary>
    Public Property Visible As Boolean Implements IUserInterface.Visible
        Get
            Return _visible
        End Get
        Set(value As Boolean)
            _visible = value
            If value Then
                'ShowView
                _taskPaneView.ShowView()
            Else
                'HideView
                _taskPaneView.HideView()
            End If
        End Set
    End Property


    Public Property IconResourceKey As String Implements IUserInterface.IconResourceKey
        Get
            Return _iconResourceKey
        End Get
        Set(value As String)
            _iconResourceKey = value
        End Set
    End Property

    Public Property Header As String Implements IUserInterface.Header
        Get
            Return _header
        End Get
        Set(ByVal value As String)
            _header = value
        End Set
    End Property


    Public Property ToolTip As String Implements IUserInterface.ToolTip
        Get
            Return _tooltip
        End Get
        Set
            _tooltip = value
        End Set
    End Property

    ''' <summary>
    ''' The ShowView result is only traced. Activated is not raised here but comes from the pane's
    ''' notification.
    ''' </summary>
    Public Sub Activate() Implements IUserInterface.Activate
        Dim result As Boolean = _taskPaneView.ShowView()
        Trace.TraceInformation($"TaskPaneView.ShowView() returned {result}", Me.GetType().Name)
    End Sub

    Public Property Height As Double Implements IUserInterface.Height
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property Left As Double Implements IUserInterface.Left
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property Top As Double Implements IUserInterface.Top
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property Width As Double Implements IUserInterface.Width
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Double)
            Throw New NotImplementedException()
        End Set
    End Property

    ''' <summary>
    ''' Always False.
    ''' </summary>
    Public ReadOnly Property CanBeClosed As Boolean Implements IUserInterface.CanBeClosed
        Get
            Return False
        End Get
    End Property

    Public Sub Close() Implements IUserInterface.Close
        Throw New NotImplementedException()
    End Sub

    Public Sub Close(dialogResult As Boolean) Implements IUserInterface.Close
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' When called from another thread, it re-posts itself asynchronously to the captured
    ''' dispatcher with the same arguments, so handlers run on that thread.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(e As PropertyChangedEventArgs)
        If VerifyAccess() Then
            RaiseEvent PropertyChanged(Me, e)
        Else
            Dispatcher.BeginInvoke(New Action(Of PropertyChangedEventArgs)(AddressOf OnPropertyChanged), New Object() {e})
        End If
    End Sub

    Public Sub Hide() Implements IUserInterface.Hide
        Throw New NotImplementedException()
    End Sub

    ''' <summary>
    ''' Holds a timer only while a deactivation is pending. Elapsed fires on a thread-pool thread,
    ''' so every access to it is guarded by _deactivateLock.
    ''' </summary>
    Private WithEvents _deactivateTimer As Timers.Timer = Nothing
    Private ReadOnly _deactivateLock As New Object()

    ''' <summary>
    ''' A pending timer means the pane came back within 100 ms of a deactivation. The timer is
    ''' cancelled and Activated is suppressed, since Deactivated was never raised. It returns 0 to
    ''' SolidWorks.
    ''' </summary>
    Private Function _taskPaneView_TaskPaneActivateNotify() As Integer Handles _taskPaneView.TaskPaneActivateNotify
        Dim pending As Boolean
        SyncLock _deactivateLock
            pending = _deactivateTimer IsNot Nothing
            If pending Then
                _deactivateTimer.Stop()
                _deactivateTimer.Dispose()
                _deactivateTimer = Nothing
            End If
        End SyncLock
        If Not pending Then
            RaiseEvent Activated(Me, EventArgs.Empty)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Further deactivations while one is pending keep the first timer without restarting it, so
    ''' Deactivated fires 100 ms after the first one.
    ''' </summary>
    Private Function _taskPaneView_TaskPaneDeactivateNotify() As Integer Handles _taskPaneView.TaskPaneDeactivateNotify
        SyncLock _deactivateLock
            If _deactivateTimer IsNot Nothing Then
                Return 0
            End If
            ' With AutoReset False the timer elapses once, 100 ms after Start.
            _deactivateTimer = New Timers.Timer(100)
            _deactivateTimer.AutoReset = False
            _deactivateTimer.Start()
        End SyncLock
        Return 0
    End Function

    ''' <summary>
    ''' Compares sender with the current timer, so an Elapsed that raced a cancelling activation is
    ''' ignored. Deactivated is raised outside the lock on the timer's thread, not the dispatcher's.
    ''' </summary>
    Private Sub _deactivatedTimer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles _deactivateTimer.Elapsed
        SyncLock _deactivateLock
            If sender IsNot _deactivateTimer Then
                Return
            End If
            _deactivateTimer = Nothing
        End SyncLock
        DirectCast(sender, Timers.Timer).Dispose()
        RaiseEvent Deactivated(Me, EventArgs.Empty)
    End Sub

    Public Property State As System.Windows.WindowState Implements IUserInterface.State
        Get
            ' The getter always reports Normal.
            Return System.Windows.WindowState.Normal
        End Get
        Set(value As System.Windows.WindowState)
            Throw New NotImplementedException()
        End Set
    End Property

    Public Property TopMost As Boolean Implements IUserInterface.TopMost
        Get
            Throw New NotImplementedException()
        End Get
        Set(value As Boolean)
            Throw New NotImplementedException()
        End Set
    End Property

End Class
