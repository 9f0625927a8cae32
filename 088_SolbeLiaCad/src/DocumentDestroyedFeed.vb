' Reports at info level that a document was destroyed, with the document as both subject and
' source; FileName is read from the document's full path on each access.
Imports System.Diagnostics
Imports SolbeLia.Interfaces.Cad

Public Class DocumentDestroyedFeed
    Inherits DocumentFeed
    Implements IDocumentDestroyedFeed

    Public Sub New(document As Document)
        MyBase.New(document, "Document was destroyed.", document, TraceLevel.Info)
    End Sub

    Public Overrides ReadOnly Property FileName As String Implements IDocumentDestroyedFeed.FileName
        Get
            Return Document.FullPath
        End Get
    End Property


End Class
