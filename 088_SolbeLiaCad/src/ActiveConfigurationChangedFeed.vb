' Info-level feed for a change of a document's active configuration, with the document as subject
' and source and its full path as FileName.
Imports System.Diagnostics
Imports SolbeLia.Interfaces.Cad

Public Class ActiveConfigurationChangedFeed
    Inherits DocumentFeed
    Implements IDocumentDestroyedFeed

    Public Sub New(document As Document)
        MyBase.New(document, "Active configuration changed.", document, TraceLevel.Info)

    End Sub

    Public Overrides ReadOnly Property FileName As String
        Get
            Return Document.FullPath
        End Get
    End Property


End Class
