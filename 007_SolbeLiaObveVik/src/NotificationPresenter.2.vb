' Holds one notification message that starts out as a toast and fades away on a timer. The
' constructor starts a System.Timers.Timer, and each tick adds the interval to the elapsed time.
' Once the fade point is passed, each tick lowers ToastOpacity, and at the toast duration it ends
' the toast by setting IsToast to False. The parent NotificationsPresenter listens for that change
' on its current toast. Closing ends the toast and then removes the message from the parent's
' list.
Imports System.Timers

Namespace SolbeLia.ObveVik
Partial Public Class NotificationPresenter : Inherits Library.PresenterBase
#Region " Construction "

    Friend Sub New(parent As NotificationsPresenter, message As String)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        _message = message
        _closeCommand = New Library.SimpleCommand(parent.ServiceContainer, AddressOf OnClosed) With {.CanExecute = True}
        ' The timer runs from construction, so every notification starts counting its toast time
        ' at once. No SynchronizingObject is set, so ticks run on a thread-pool thread.
        _toastTimer = New Timers.Timer(ToastTimerInterval)
        _toastTimer.Start()
        _isToast = True
        ToastOpacity = 1
    End Sub


#End Region

#Region " Toast  "

    Public Property IsToast As Boolean
        Get
            Return _isToast
        End Get
        Set(value As Boolean)
            ' Any assignment stops the timer, even setting True, so a toast cannot be restarted
            ' through this property.
            _toastTimer.Stop()
            _isToast = value
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("IsToast"))
        End Set
    End Property

    Public Property ElapsedToastTime As Double
        Get
            Return _elapsedToastTime
        End Get
        Private Set(value As Double)
            _elapsedToastTime = value
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("ElapsedToastTime"))
        End Set
    End Property

    Public Property ToastOpacity As Double
        Get
            Return _toastOpacity
        End Get
        Set(value As Double)
            _toastOpacity = value
            OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("ToastOpacity"))
        End Set
    End Property

#End Region

#Region " Parent "

    Public ReadOnly Property Parent As NotificationsPresenter
        Get
            Return _parent
        End Get
    End Property

#End Region

#Region " Message "

    Public ReadOnly Property Message As String
        Get
            Return _message
        End Get
    End Property


#End Region

#Region " Close "

    Public ReadOnly Property CloseCommand As Library.SimpleCommand
        Get
            Return _closeCommand
        End Get
    End Property

    Private Sub OnClosed()
        ' Ending the toast first stops the timer and lets the parent clear its current toast
        ' before the message leaves the list.
        IsToast = False
        _parent.Notifications.Remove(Me)
    End Sub


#End Region

    Private Sub _toastTimer_Elapsed(source As Object, e As Timers.ElapsedEventArgs) Handles _toastTimer.Elapsed
        ElapsedToastTime += ToastTimerInterval
        If ElapsedToastTime >= ToastFadeOutPoint Then
            ' Opacity falls by 1 for every 1000 ms past the fade point. For example, 500 ms past
            ' the point gives 1 - 500/1000 = 0.5.
            ToastOpacity = 1 - ((ElapsedToastTime - ToastFadeOutPoint) / 1000)
        End If
        ' Setting IsToast raises the change that the parent uses to drop this as its current
        ' toast.
        If ElapsedToastTime >= ToastDuration Then
            IsToast = False
        End If
    End Sub

End Class
End Namespace
