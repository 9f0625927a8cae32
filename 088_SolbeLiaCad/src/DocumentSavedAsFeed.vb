''' <summary>
''' Saved feed for save-as that adds nothing, so its message stays "Document was saved."
''' </summary>
Public Class DocumentSavedAsFeed
    Inherits DocumentSavedFeed


    Public Sub New(document As Document, oldFileName As String, newFileName As String)
        MyBase.New(document, oldFileName, newFileName)

    End Sub
End Class
