' Modal progress window that turns user attempts to close it into one cancellation request and
' closes for real only when asked in code. Escape, the Cancel button and the close box all go
' through DoCancel, which sets IsCancellationRequested and raises CancelRequested. RequestClose
' runs Close on the window's dispatcher, so it may be called from another thread.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Interaction logic for ProgressLogWindow.xaml
''' </summary>
Partial Public Class ProgressLogWindow

    ''' <summary>
    ''' Raised by DoCancel only while IsCancellationRequested is still False.
    ''' </summary>
    Public Event CancelRequested(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Identifies the IsCancellationRequested dependency property.
    ''' </summary>
    Public Shared IsCancellationRequestedProperty As DependencyProperty =
     DependencyProperty.Register(
          "IsCancellationRequested", GetType(Boolean),
          GetType(ProgressLogWindow))

    Public Property IsCancellationRequested() As Boolean
        Get
            Return CType(GetValue(IsCancellationRequestedProperty), Boolean)
        End Get
        Set(value As Boolean)
            SetValue(IsCancellationRequestedProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Identifies the CancelText dependency property.
    ''' </summary>
    Public Shared CancelTextProperty As DependencyProperty =
     DependencyProperty.Register(
          "CancelText", GetType(String),
          GetType(ProgressLogWindow))

    Public Property CancelText() As String
        Get
            Return CType(GetValue(CancelTextProperty), String)
        End Get
        Set(value As String)
            SetValue(CancelTextProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Requests programmatic closing of the window.
    ''' </summary>
    Public Sub RequestClose()
        ' The flag is set before Close so the Closing handler lets this close through instead of
        ' turning it into a cancel; repeated calls do nothing.
        If Not _closeRequested Then
            _closeRequested = True
            ' Invoke blocks the caller until Close has run on the window's thread.
            Dispatcher.Invoke(New Action(AddressOf Close))
        End If
    End Sub
    ''' <summary>
    ''' Tracks whether programmatic closing was requested.
    ''' </summary>
    Private _closeRequested As Boolean = False

    Private Sub DoCancel()
        If Not Me.IsCancellationRequested Then
            Me.IsCancellationRequested = True
            RaiseEvent CancelRequested(Me, New EventArgs)
        End If
    End Sub
    Private Sub ProgressLogWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' A user close before any cancel is blocked and becomes a cancel; once cancelled, a second
        ' close attempt is allowed to proceed.
        If Not Me._closeRequested AndAlso Not Me.IsCancellationRequested Then
            e.Cancel = True
            DoCancel()
        End If
    End Sub

    Private Sub Window_KeyDown(sender As Object, e As KeyEventArgs)
        If e.Key = Key.Escape Then
            DoCancel()
        End If
    End Sub

    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs)
        DoCancel()
    End Sub
End Class
