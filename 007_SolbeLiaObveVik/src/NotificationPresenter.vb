' Holds one notification message that is first shown as a toast and then fades out. A timer adds a
' fixed step to the elapsed time on each tick, lowers opacity after the fade point and ends the
' toast at the full duration. Closing stops the toast and removes the item from the parent's
' Notifications list. System.Timers.Timer raises Elapsed on a thread-pool thread, so those
' property changes are raised off the UI thread.
Imports System.ComponentModel
Imports System.Timers
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Presenter for Notification view model
    ''' </summary>
    Public Class NotificationPresenter
        Inherits PresenterBase
        ''' <summary>
        ''' All three values are milliseconds: tick length, total toast life and the moment fading
        ''' begins.
        ''' </summary>
        Private Const ToastTimerInterval As Double = 50.0
        Private Const ToastDuration As Double = 4000.0
        Private Const ToastFadeOutPoint As Double = 3000.0

        Private WithEvents _toastTimer As System.Timers.Timer

        Private _isToast As Boolean
        Private _elapsedToastTime As Double
        Private _toastOpacity As Double

        Private _parent As NotificationsPresenter
        Private _message As String
        Private _closeCommand As SimpleCommand

        Friend Sub New(parent As NotificationsPresenter, message As String)
            MyBase.New(parent.ServiceContainer)
            Me._parent = parent
            Me._message = message

            Me._closeCommand = New SimpleCommand(parent.ServiceContainer, New Action(AddressOf Me.OnClosed)) With {.CanExecute = True}
            Me._toastTimer = New System.Timers.Timer(ToastTimerInterval)
            ' The countdown starts at construction, not when a view first shows the toast.
            Me._toastTimer.Start()
            Me._isToast = True
            Me.ToastOpacity = 1.0
        End Sub

        Public Property IsToast() As Boolean
            Get
                Return Me._isToast
            End Get
            Set

                ' Every set stops the timer, including setting True, so the countdown never
                ' restarts.
                Me._toastTimer.Stop()

                Me._isToast = Value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.IsToast)))
            End Set
        End Property

        Public Property ElapsedToastTime() As Double
            Get
                Return Me._elapsedToastTime
            End Get
            Private Set

                Me._elapsedToastTime = Value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.ElapsedToastTime)))
            End Set
        End Property

        Public Property ToastOpacity() As Double
            Get
                Return Me._toastOpacity
            End Get
            Set

                Me._toastOpacity = Value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Me.ToastOpacity)))
            End Set
        End Property

        Public ReadOnly Property Parent() As NotificationsPresenter
            Get
                Return Me._parent
            End Get
        End Property

        Public ReadOnly Property Message() As String
            Get
                Return Me._message
            End Get
        End Property

        Public ReadOnly Property CloseCommand() As SimpleCommand
            Get
                Return Me._closeCommand
            End Get
        End Property


        ''' <summary>
        ''' Runs through CloseCommand; the toast is stopped before the item leaves the parent's
        ''' list.
        ''' </summary>
        Private Sub OnClosed()
            Me.IsToast = False
            Me._parent.Notifications.Remove(Me)
        End Sub

        Private Sub _toastTimer_Elapsed(source As Object, e As ElapsedEventArgs) Handles _toastTimer.Elapsed
            ' Elapsed time counts ticks rather than the wall clock: each tick adds exactly 50,
            ' whatever the real delay.
            Me.ElapsedToastTime += ToastTimerInterval
            If Me.ElapsedToastTime >= ToastFadeOutPoint Then
                ' Opacity drops linearly over the last second: at 3500 it is 1 - 500/1000 = 0.5,
                ' and at 4000 it reaches 0.0.
                Me.ToastOpacity = 1.0 - ((Me.ElapsedToastTime - ToastFadeOutPoint) / 1000.0)
            End If
            ' After 80 ticks (80 × 50 = 4000), IsToast turns False, which also stops the timer.
            If Me.ElapsedToastTime >= ToastDuration Then
                Me.IsToast = False
            End If
        End Sub
    End Class
End Namespace
