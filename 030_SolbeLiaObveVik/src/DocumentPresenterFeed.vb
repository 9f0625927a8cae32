' Base feed that attaches a document presenter to a message. One constructor fixes the trace level
' at Info, the other lets the caller choose it, and both keep the presenter for readers of the
' feed.
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Application

Public Class DocumentPresenterFeed
    Inherits FeedBase

    Private _documentPresenter As DocumentPresenter
    Friend Sub New(message As String, source As Object, document As DocumentPresenter)
        MyBase.New(message, source, TraceLevel.Info)
        _documentPresenter = document
    End Sub
    Friend Sub New(message As String, source As Object, traceLevel As TraceLevel, document As DocumentPresenter)
        MyBase.New(message, source, traceLevel)
        _documentPresenter = document
    End Sub
    Public ReadOnly Property DocumentPresenter As DocumentPresenter
        Get
            Return _documentPresenter
        End Get
    End Property
End Class
