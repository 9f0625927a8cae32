' Passes a notification text on in two steps. It wraps the text in an info-level feed submitted to
' the application, then forwards it to the presenter's notifications if a presenter exists.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik.Activities

    Partial Public Class ObveVikImplementation : Implements IObveVik, IVariableSource, INotifier

        ''' <summary>
        ''' As an Async Sub it returns no task, so callers cannot await it or catch its exceptions.
        ''' </summary>
        Public Async Sub Notify(feedText As String) Implements INotifier.Notify

            If Me._cancellationToken.IsCancellationRequested Then Return

            Dim feed = New Library.FeedBase(feedText, Me, TraceLevel.Info)

            Me._documentManagerMode.Application.SubmitFeed(feed)

            Dim presenter = Me._documentManagerMode.Application.Presenter
            If presenter Is Nothing Then Return

            Await presenter.Notifications.Notify(feedText)

        End Sub

    End Class
End Namespace
