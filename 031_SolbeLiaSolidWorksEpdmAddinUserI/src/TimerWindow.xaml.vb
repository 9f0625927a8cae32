Imports System.ComponentModel
Imports System.Threading
Imports System.Windows

Public Class TimerWindow
  Private _running As Boolean = False

  ''' <summary>
  ''' Change the visibility of the Title
  ''' </summary>
  ''' <value>Hide/Show Title</value>
  ''' <returns>Visibility of the Title (Hidden, Visible, Collapsed)</returns>
  ''' <remarks>Visibility value is either visible, hidden or collapsed</remarks>
  Public Property TitleVisibility As Visibility
    Get
      Return TitleTextBlock.Visibility
    End Get
    Set(value As Visibility)
      TitleTextBlock.Visibility = value
    End Set
  End Property

  ''' <summary>
  ''' Change Visibility of 3rd Button, if needed.
  ''' </summary>
  ''' <value>Hide/Show Other Button</value>
  ''' <returns>Visibility of 3rd Button (Hidden, Visible, Collapsed)</returns>
  ''' <remarks>Visibility value is either visible, hidden or collapsed</remarks>
  Public Property OtherVisibility As Visibility
    Get
      Return OtherButton.Visibility
    End Get
    Set(ByVal value As Visibility)
      OtherButton.Visibility = value
    End Set
  End Property

  Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs) Handles OkButton.Click
    _running = False
    ' DialogResult can only be set on a window opened with ShowDialog.
    DialogResult = True
    Close()
  End Sub

  Public ReadOnly Property TimerData As TimerData
    Get
      Return DataContext
    End Get
  End Property

  Private Sub Window_Closing_1(sender As Object, e As CancelEventArgs)
    ' Stops the countdown loop however the window is closed.
    _running = False
  End Sub

  ''' <summary>
  ''' Prepares the timebar to start.
  ''' </summary>
  Public Sub Start()
    ' A second call while the countdown runs does nothing.
    If _running Then Return

    _running = True

    Dim timerDataValue = TimerData
    Dim start = DateTime.Now

    ' The loop runs off the window's thread, so updates and Close go through Dispatcher.Invoke.
    Task.Factory.StartNew(
      Sub()
        While DateTime.Now - start <= New TimeSpan(hours:=0, minutes:=0, seconds:=timerDataValue.Duration) _
          AndAlso _running
          Thread.Sleep(100)

          ' With Duration 30 and 2.7 s elapsed, 30 - 2 = 28.
          Dim timeLeft = timerDataValue.Duration - CInt(Math.Floor((DateTime.Now - start).TotalSeconds))

          If timeLeft < 0 Then timeLeft = 0
          If timeLeft <> timerDataValue.TimeLeft Then
            Dispatcher.Invoke(Sub() timerDataValue.TimeLeft = timeLeft)
          End If
        End While

        ' DialogResult is not set here, so a timeout makes ShowDialog return False.
        Dispatcher.Invoke(Sub() Close())
      End Sub)
  End Sub

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

    DataContext = New TimerData()
  End Sub

  Private Sub MenuItem_Click_1(sender As Object, e As RoutedEventArgs)
    Clipboard.SetText(MessageTextBlock.Text)
  End Sub
End Class
