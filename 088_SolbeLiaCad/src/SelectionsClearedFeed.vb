''' <summary>
''' Feed that reports all selections cleared; it carries only a message and a source, and the
''' message defaults to "Selections cleared...".
''' </summary>
Public Class SelectionsClearedFeed
    Inherits Library.FeedBase
    Implements Interfaces.Cad.ISelectionsClearedFeed

    Sub New(ByVal source As Object)
        Me.New($"Selections cleared...", source)
    End Sub

    Sub New(ByVal message As String, ByVal source As Object)
        MyBase.New(message, source)
    End Sub

End Class
