' Sends notifications to the application. Unless cancellation has been requested, each feed is
' submitted as a new Info-level feed tagged with this instance. It is then shown through the
' presenter's notifications when a presenter exists. Because Notify is an Async Sub, callers
' cannot await it.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Activities
Partial Public Class ObveVikImplementation
    Implements IObveVik, IVariableSource, INotifier


    Private Async Sub Notify(feed As FeedBase) Implements INotifier.Notify
        If _cancellationToken.IsCancellationRequested Then
            Return
        End If

        _documentManagerMode.Application.SubmitFeed(New FeedBase(feed, Me, TraceLevel.Info))
        Dim presenter = _documentManagerMode.Application.Presenter
        If presenter Is Nothing Then Return
        Await presenter.Notifications.Notify(feed)
    End Sub

End Class
End Namespace
