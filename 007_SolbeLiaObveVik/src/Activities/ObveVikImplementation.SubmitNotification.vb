' Posts a message to the application as an informational feed and, when a presenter is available,
' also shows it as a notification. A cancelled run does neither.
Imports System.Activities
Imports System.Activities.Expressions
Imports SolbeLia.Security.RepriseImplementation
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports SolbeLia.SolidWorks.PdmEnterprise


Namespace SolbeLia.ObveVik.Activities

    Partial Class ObveVikImplementation : Implements Api.IObveVik, IVariableSource, INotifier

#Region "Public friend methods"

        ''' <summary>
        ''' Submits a message as a feed and shows it as a notification
        ''' </summary>
        Friend Async Sub SubmitNotification(message As String)
            ' Checked first so that nothing is recorded or shown once cancellation has been
            ' requested.
            If _cancellationToken.IsCancellationRequested Then Return

            _documentManagerMode.Application.SubmitFeed(New FeedBase(message, Me, TraceLevel.Info))

            Dim presenter = _documentManagerMode.Application.Presenter
            ' Without a presenter the feed has still been submitted; only the visible notification
            ' is skipped.
            If presenter Is Nothing Then Return

            Await presenter.Notifications.Notify(message)
        End Sub

#End Region

    End Class

End Namespace
