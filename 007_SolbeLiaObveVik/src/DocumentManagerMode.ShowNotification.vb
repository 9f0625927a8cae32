' Lets derived document manager modes show a notification by passing it to the application
' presenter's notifications. Because this is an Async Sub, callers cannot await the notification
' or observe its outcome.
Imports System.Threading.Thread
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Drawings
Imports SolbeLia.Library.Controls
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik.Services

Namespace SolbeLia.ObveVik
    Partial Public MustInherit Class DocumentManagerMode
        Inherits ModeBase

        Protected Async Sub ShowNotification(notification As NotificationPresenter)
            Await Me.Application.Presenter.Notifications.Notify(notification)
        End Sub

    End Class
End Namespace
