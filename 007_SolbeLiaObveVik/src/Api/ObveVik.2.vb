' Gives ObveVik the notifier and variable-source roles; Notify hands each message to the host
' application's notifications without the caller waiting for it.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Api
    Partial Public Class ObveVik
        Implements Api.IVariableSource
        Implements Api.INotifier

        Public Async Sub Notify(message As String) Implements Api.INotifier.Notify
            Dim application = _documentManagerMode.Application.Presenter

            Await application.Notifications.Notify(message)

        End Sub
    End Class
End Namespace
