' Lets document manager modes show a message through the application's notification presenter,
' finishing when that notification's task completes.
Namespace SolbeLia.ObveVik
Partial Public MustInherit Class DocumentManagerMode
    Inherits ModeBase

    Protected Async Function NotifyAsync(ByVal message As String) As System.Threading.Tasks.Task
        Await Me.Application.Presenter.Notifications.Notify(message)
    End Function

End Class
End Namespace
