' WPF progress window that turns the cancel button, the Escape key and a user close into one
' CancelRequested event, while code can close it through RequestClose. IsCancellationRequested and
' CancelText are dependency properties so the XAML can bind to them. A user close is refused until
' cancellation has been requested. A close made through RequestClose always goes through.
#Region " Imports "

Imports System.ComponentModel
Imports System.Windows

#End Region 'Imports

''' <summary>
''' Interaction logic for ProgressWindow2.xaml
''' </summary>
Partial Public Class ProgressWindow2

#Region " CancelRequested "

    Public Event CancelRequested(ByVal sender As Object, ByVal e As EventArgs)

    Public Shared IsCancellationRequestedProperty As DependencyProperty = _
        DependencyProperty.Register("IsCancellationRequested", GetType(Boolean), GetType(ProgressWindow2))
    Public Property IsCancellationRequested() As Boolean
        Get
            Return CBool(GetValue(IsCancellationRequestedProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsCancellationRequestedProperty, value)
        End Set
    End Property

    Public Shared CancelTextProperty As DependencyProperty = _
        DependencyProperty.Register("CancelText", GetType(String), GetType(ProgressWindow2))
    Public Property CancelText() As String
        Get
            Return CStr(GetValue(CancelTextProperty))
        End Get
        Set(ByVal value As String)
            SetValue(CancelTextProperty, value)
        End Set
    End Property

#End Region 'CancelRequested


#Region " Constructor "

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region 'Constructor


#Region " RequestClose "

    Private _closeRequested As Boolean = False

    ''' <summary>
    ''' The flag is set before Close so the Closing handler lets this close through.
    ''' Dispatcher.Invoke makes the call work from any thread, and repeat calls do nothing.
    ''' </summary>
    Public Sub RequestClose()
        If Not _closeRequested Then
            _closeRequested = True
            Me.Dispatcher.Invoke(Sub() Me.Close())
        End If
    End Sub

#End Region 'RequestClose


#Region " DoCancel "

    ''' <summary>
    ''' The flag stops the event from being raised twice, for example when Escape is pressed after
    ''' the button was clicked.
    ''' </summary>
    Private Sub DoCancel()
        If Not IsCancellationRequested Then
            IsCancellationRequested = True
            RaiseEvent CancelRequested(Me, New EventArgs)
        End If
    End Sub

#End Region 'DoCancel


#Region " Window_Closing "

    Private Sub ProgressLogWindow_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' The first user close is cancelled and becomes a cancel request. Once cancellation has
        ' been requested, a further close is allowed.
        If Not _closeRequested AndAlso Not IsCancellationRequested Then
            e.Cancel = True
            DoCancel()
        End If
    End Sub

#End Region 'Window_Closing


#Region " Window_KeyDown "

    Private Sub Window_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Input.Key.Escape Then DoCancel()
    End Sub

#End Region 'Window_KeyDown


#Region " CancelButton_Click "

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        DoCancel()
    End Sub

#End Region 'CancelButton_Click


End Class
