' Runs a list of RunActionOperation items one after another on a background task once the window
' loads, and shows their combined progress. Before the run, each operation gets one shared
' RunActionDictionary and a start offset, and the bar maximum is the sum of their Positions. The
' worker sets the DataContext to the running operation through the dispatcher and closes the
' window with DialogResult True when all finish. The cancel button and close attempts both go
' through DoCancel, and the window stays open until the worker sets Complete.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports System.Threading

''' <summary>
''' Window that shows the progress of RunAction
''' </summary>
Public Class ProgressWindow

    ''' <summary>
    ''' Result of the operation
    ''' </summary>
    Public Property Result As ProgressResult
    ''' <summary>
    ''' List of RunActions to go through (includes callbacks)
    ''' </summary>
    Public Property Tasks As New List(Of RunActionOperation)
    ''' <summary>
    ''' All tasks completed
    ''' </summary>
    Public Property Complete As Boolean = False

    Private _resultLock As Object = New Object

    Private _tokenSource As CancellationTokenSource
    Private _currentOperation As RunActionOperation

    Private _dictionary As RunActionDictionary
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' With no cancellation pending, closing calls DoCancel and blocks the close unless Complete is set. Once
    ''' cancellation is pending, the close is refused until the work loop has set Complete.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        ' The base handler runs first. Only Complete lets the close through, so while the worker
        ' runs, a close by the user becomes a cancel request instead.
        MyBase.OnClosing(e)

        If Not _tokenSource.IsCancellationRequested Then
            DoCancel()
            If Not Complete Then
                e.Cancel = True
            End If
            Exit Sub
        End If

        If Not Complete Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' All operations share one fresh dictionary, so values an operation stores are visible to the
    ''' operations after it.
    ''' </summary>
    Private Sub SetDictionary()
        _dictionary = New RunActionDictionary
        For Each item In Tasks
            item.Values = _dictionary
        Next
    End Sub
    Private Function GetMaximum() As Integer
        GetMaximum = 0
        For Each item In Tasks
            GetMaximum += item.Positions
        Next
    End Function

    ''' <summary>
    ''' Example: Positions 1, 3 and 2 give start offsets 0, 1 and 4 and a maximum of 6, so the last
    ''' operation at Position 2 reaches GlobalPosition 6.
    ''' </summary>
    Private Sub SetStartPositions()
        Dim startPosition As Integer = 0

        For Each item In Tasks
            item.StartPosition = startPosition
            startPosition += item.Positions
        Next
    End Sub
    ''' <summary>
    ''' With no tasks the maximum is 0, and the worker closes the window at once with DialogResult
    ''' True.
    ''' </summary>
    Public Sub StartProgress()

        ProgressBar1.Minimum = 0
        ProgressBar1.Maximum = GetMaximum()
        Complete = False

        SetDictionary()
        SetStartPositions()

        _tokenSource = New CancellationTokenSource()

        Dim token = _tokenSource.Token

        Dim workTask = Task.Factory.StartNew(Sub()

                                                                 For Each item In Tasks

                                                                     Dim callback = item

                                                                     Me.Dispatcher.Invoke(New Action(Sub()
                                                                                                         Me.DataContext = callback
                                                                                                     End Sub))

                                                                     ' The window sees cancellation only between
                                                                     ' operations; a running operation stops early only
                                                                     ' if its own action watches the token.
                                                                     If token.IsCancellationRequested Then
                                                                         Me.Dispatcher.Invoke(Sub()
                                                                                                  DialogResult = False
                                                                                                  ' Complete must be True before Close, otherwise
                                                                                                  ' OnClosing refuses the close.
                                                                                                  Complete = True
                                                                                                  Close()
                                                                                              End Sub)
                                                                         Exit Sub
                                                                     End If

                                                                     item.Work(token)
                                                                 Next

                                                                 Me.Dispatcher.Invoke(Sub()
                                                                                          ' Complete is set before DialogResult and Close so
                                                                                          ' that OnClosing does not cancel this close.
                                                                                          Complete = True
                                                                                          DialogResult = True
                                                                                          Close()
                                                                                      End Sub)

                                                             End Sub, token)

    End Sub

    Private Sub Window_Loaded_1(sender As Object, e As RoutedEventArgs)
        StartProgress()
    End Sub

    Private Sub SetResult(result As ProgressResult)

        SyncLock _resultLock
            If Me.Result Is Nothing Then
                Me.Result = result
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Once cancellation is requested, repeat calls do nothing, so the button is disabled and
    ''' relabelled only once.
    ''' </summary>
    Private Sub DoCancel()

        If _tokenSource.IsCancellationRequested Then
            Exit Sub
        End If
        CancelButton.Content = "Canceling..."
        CancelButton.IsEnabled = False
        _tokenSource.Cancel()
    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        DoCancel()
    End Sub
End Class
