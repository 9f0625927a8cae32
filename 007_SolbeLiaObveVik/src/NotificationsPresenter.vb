' Keeps the list of notification messages and tracks which one is currently shown as a toast.
' Notify creates a NotificationPresenter on the WPF dispatcher, adds it to the list and makes it
' the current toast. Because the current toast field is WithEvents, only that notification's
' property changes are handled. When its IsToast turns False, the current toast is cleared.
Imports System
Imports System.Collections.ObjectModel

Namespace SolbeLia.ObveVik
Partial Public Class NotificationsPresenter : Inherits Global.SolbeLia.Library.PresenterBase

    Public ReadOnly Property Notifications As ObservableCollection(Of NotificationPresenter)
        Get
            Return _notifications
        End Get
    End Property

    ''' <summary>
    ''' The work is marshalled to the application dispatcher so that the ObservableCollection and
    ''' the bound property change on the UI thread. The awaited result is the new presenter.
    ''' </summary>
    Public Async Function Notify(message As String) As Task(Of NotificationPresenter)
        Return Await System.Windows.Application.Current.Dispatcher().InvokeAsync(
            Function()
                Dim notification = New NotificationPresenter(Me, message)
                _notifications.Add(notification)
                ' Each new notification replaces the previous toast. The previous one stays in the
                ' list, and its events are no longer handled.
                CurrentToastNotification = notification
                Return notification
            End Function)
    End Function

    Private _clearAllCommand As global.SolbeLia.Library.SimpleCommand
    Public ReadOnly Property ClearAllCommand As global.SolbeLia.Library.SimpleCommand
        Get
            Return _clearAllCommand
        End Get
    End Property
    ''' <summary>
    ''' Only the list is emptied. CurrentToastNotification is left as it is until its own toast
    ''' ends.
    ''' </summary>
    Private Sub OnClearAllClicked()
        _notifications.Clear()
    End Sub

#Region " Current Toast Notification "
    ''' <summary>
    ''' WithEvents moves the PropertyChanged subscription to whichever presenter is assigned, so the
    ''' handler below always follows the current toast.
    ''' </summary>
    Private WithEvents _currentToastNotification As NotificationPresenter
    Public Property CurrentToastNotification As NotificationPresenter
        Get
            Return _currentToastNotification
        End Get
        Private Set(value As NotificationPresenter)
            _currentToastNotification = value
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("CurrentToastNotification"))
        End Set
    End Property
    Public Sub Toast_PropertyChanged(sender As Object,
                                                              e As ComponentModel.PropertyChangedEventArgs) Handles _currentToastNotification.PropertyChanged
        If e.PropertyName.Equals("IsToast") Then
            ' The current toast is cleared only when its toast state turns off. Setting IsToast to
            ' True again keeps it.
            If Not _currentToastNotification.IsToast Then
                CurrentToastNotification = Nothing
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
