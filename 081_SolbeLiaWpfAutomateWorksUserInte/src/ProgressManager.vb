Imports SolbeLia.Interfaces.Application
Imports SolbeLia.AutomateWorks

''' <summary>
''' Progress presenter that shows a ProgressLogWindow on its own STA thread and links the window's
''' cancel request to a CancellationTokenSource and an optional CancelAction. ShowWindow creates the
''' window and token; CloseWindow unhooks, closes and drops both, after which ShowWindow may be
''' called again. The window's DataContext is this object, so its bindings read this presenter.
''' </summary>
Public Class ProgressManager
    Inherits ProgressPresenter

    Public Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

    Public Property CancelAction() As Action
#Region "IProgressLog"
    Private _tokensource As Threading.CancellationTokenSource = Nothing
    Private _token As Threading.CancellationToken = Nothing
    ''' <summary>
    ''' Runs when the window raises CancelRequested. The button label changes first, the token is
    ''' cancelled, then CancelAction runs if one is set.
    ''' </summary>
    Private Sub CancelRequested(sender As Object, e As System.EventArgs)
        _logWindow.CancelText = "Cancelling..."
        ' This handler runs on the window's thread, so CancelAction is invoked there too, not on
        ' the thread that called ShowWindow.
        _tokensource.Cancel()
        If Not CancelAction Is Nothing Then
            CancelAction.Invoke()
        End If
    End Sub
    Public ReadOnly Property IsCancellationRequested As Boolean
        Get
            ' Before ShowWindow or after CloseWindow _token is the default CancellationToken,
            ' which reports False.
            Return _token.IsCancellationRequested
        End Get
    End Property
    Public Sub CloseWindow()
        If Not _logWindow Is Nothing Then
            RemoveHandler _logWindow.CancelRequested, AddressOf CancelRequested
            ' RequestClose waits until Close has run on the window thread, so ShowDialog returns
            ' there and that thread's delegate ends.
            _logWindow.RequestClose()
            _logWindow = Nothing
            _tokensource = Nothing
            _token = Nothing
        End If
    End Sub
    Private _logWindow As ProgressLogWindow
    Private _logWindowLoaded As Boolean = False
    Private Sub LogWindowLoaded(sender As Object, e As System.EventArgs)
        _logWindowLoaded = True
    End Sub
    ''' <summary>
    ''' Throws if a window is already open. ShowDialog blocks its own thread until the window
    ''' closes; this method waits only until that thread has assigned _logWindow.
    ''' </summary>
    Public Sub ShowWindow()
        If Not _logWindow Is Nothing Then
            Throw New InvalidOperationException("Log window is already visible.")
        End If
        ' The caller continues only once the worker thread has assigned _logWindow and the token,
        ' so an immediate CloseWindow or cancellation check finds them set.
        Dim ready As New Threading.ManualResetEventSlim(False)
        Dim newThread As New System.Threading.Thread(
            Sub()
                _logWindow = New ProgressLogWindow
                _logWindow.Topmost = True
                _logWindow.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
                _logWindow.DataContext = Me
                _logWindow.CancelText = "Cancel"
                _tokensource = New Threading.CancellationTokenSource
                _token = _tokensource.Token
                AddHandler _logWindow.Loaded, AddressOf LogWindowLoaded
                AddHandler _logWindow.CancelRequested, AddressOf CancelRequested
                ready.Set()
                _logWindow.ShowDialog()
            End Sub)
        ' WPF windows need a single-threaded apartment; ShowDialog pumps this thread's own
        ' dispatcher.
        newThread.SetApartmentState(Threading.ApartmentState.STA)
        newThread.Start()
        ready.Wait()
        ready.Dispose()
    End Sub
#End Region

End Class
