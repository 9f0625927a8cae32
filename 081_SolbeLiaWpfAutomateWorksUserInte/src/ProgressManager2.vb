' Shows a modal progress window on its own STA thread and links its cancel requests to a
' CancellationToken and an optional callback. ShowWindow builds the window, token source and
' handlers on that thread and returns once they are set. CloseWindow detaches the handler, closes
' the window through its dispatcher and clears the state, so ShowWindow can be called again. The
' presenter is the window's DataContext, so the window binds to it.
#Region " Imports "

Imports System.Threading
Imports SolbeLia.AutomateWorks

#End Region 'Imports

Public Class ProgressManager2
    Inherits ProgressPresenter


#Region " Constructor "

    Public Sub New(ByVal serviceContainer As Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub

#End Region 'Constructor


#Region " IsCancellationRequested "

    ''' <summary>
    ''' Optional callback that runs after the token is cancelled, on the window's thread.
    ''' </summary>
    Private _CancelAction As Action
    Public Property CancelAction() As Action
        Get
            Return _CancelAction
        End Get
        Set(ByVal value As Action)
            _CancelAction = value
        End Set
    End Property

    ''' <summary>
    ''' Raised by the window's DoCancel at most once per window. It changes the button text, cancels
    ''' the token and then calls CancelAction.
    ''' </summary>
    Private Sub CancelRequested(ByVal sender As Object, ByVal e As EventArgs)
        _logWindow.CancelText = "Cancelling..."
        If _tokensource IsNot Nothing Then
            _tokensource.Cancel()
        End If
        If CancelAction IsNot Nothing Then
            CancelAction.Invoke()
        End If
    End Sub

    Private _tokensource As CancellationTokenSource = Nothing
    Private _token As CancellationToken = Nothing
    Public ReadOnly Property IsCancellationRequested() As Boolean
        Get
            ' After CloseWindow the token is reset to its default, which reads False.
            Return _token.IsCancellationRequested
        End Get
    End Property

#End Region 'IsCancellationRequested


#Region " CloseWindow "

    Private _logWindow As ProgressWindow2

    Public Sub CloseWindow()
        If _logWindow IsNot Nothing Then
            RemoveHandler _logWindow.CancelRequested, AddressOf CancelRequested
            ' RequestClose marshals Close onto the window thread, which ends ShowDialog and lets
            ' that thread finish.
            _logWindow.RequestClose()
            _logWindow = Nothing
            _tokensource = Nothing
            _token = Nothing
        End If
    End Sub

#End Region 'CloseWindow


#Region " ShowWindow "

    Private _logWindowLoaded As Boolean = False

    Private Sub LogWindowLoaded(ByVal sender As Object, ByVal e As EventArgs)
        _logWindowLoaded = True
    End Sub

    ''' <summary>
    ''' Throws if a window is already open.
    ''' </summary>
    Public Sub ShowWindow()
        If _logWindow IsNot Nothing Then
            Throw New InvalidOperationException("Log window is already visible.")
        Else
            ' WPF windows need an STA thread with their own dispatcher. ShowDialog blocks this
            ' thread until the window closes, while ShowWindow returns once the window is made.
            Dim windowReady As New ManualResetEventSlim(False)
            Dim windowThread As New System.Threading.Thread(
                Sub()
                    _logWindow = New ProgressWindow2
                    _logWindow.Topmost = True
                    _logWindow.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
                    _logWindow.DataContext = Me
                    _logWindow.CancelText = "Cancel"
                    _tokensource = New CancellationTokenSource
                    _token = _tokensource.Token
                    AddHandler _logWindow.Loaded, AddressOf LogWindowLoaded
                    AddHandler _logWindow.CancelRequested, AddressOf CancelRequested
                    ' The signal is set before ShowDialog blocks, so the window, token and
                    ' handlers are already assigned when ShowWindow returns and CloseWindow or
                    ' IsCancellationRequested use them.
                    windowReady.Set()
                    _logWindow.ShowDialog()
                End Sub
            )
            windowThread.SetApartmentState(ApartmentState.STA)
            windowThread.Start()
            windowReady.Wait()
        End If
    End Sub

#End Region 'ShowWindow


End Class
