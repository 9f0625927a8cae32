' Gives every mode a helper that passes a message to the application presenter's notifications and
' finishes when that call finishes.
Imports System.Threading.Tasks
Imports SolbeLia.Library.Message

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class DocumentManagerMode
    Inherits ModeBase

    Protected Async Function ShowNotification(message As String) As Task
        Await Me.Application.Presenter.Notifications.Notify(message)
    End Function
End Class
End Namespace
