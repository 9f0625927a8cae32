''' <summary>
''' Builds an Info-level feed entry announcing that a document was saved.
''' </summary>
Public Class DocumentSaveFeed
  Inherits DocumentFeed

  Public Sub New(document As Document, fileName As String)
    ' The message text is identical for every save.
    MyBase.New(document, "Document was saved.", document, TraceLevel.Info)
  End Sub
End Class
