Imports System.Collections.ObjectModel
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    Partial Public Class NotificationsPresenter

        Private ReadOnly _notifications As New ObservableCollection(Of NotificationPresenter)

        Public Sub New(parent As ApplicationPresenter)
            MyBase.New(parent.ServiceContainer)
            _clearAllCommand = New SimpleCommand(ServiceContainer, AddressOf OnClearAllClicked) With {.CanExecute = True}
        End Sub

        ''' <summary>
        ''' The second argument (a related object, or a cancellation token) is not shown.
        ''' </summary>
        Public Function Notify(message As String, context As Object) As Task(Of NotificationPresenter)
            Return Notify(message)
        End Function

        Public Function Notify(ex As Exception) As Task(Of NotificationPresenter)
            Return Notify(ex.Message)
        End Function

        Public Function Notify(feed As FeedBase) As Task(Of NotificationPresenter)
            Return Notify(feed.Message)
        End Function

        ''' <summary>
        ''' Shows a notification that was made elsewhere as the current toast.
        ''' </summary>
        Public Async Function Notify(notification As NotificationPresenter) As Task(Of NotificationPresenter)
            Return Await System.Windows.Application.Current.Dispatcher().InvokeAsync(
                Function()
                    _notifications.Add(notification)
                    CurrentToastNotification = notification
                    Return notification
                End Function)
        End Function

    End Class

End Namespace
