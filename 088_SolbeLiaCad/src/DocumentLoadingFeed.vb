' Reports at info level that a document is being loaded; no Document is passed, so it keeps only
' the file name and its DocumentContext source.
Imports System.Diagnostics
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Public Class DocumentLoadingFeed
    Inherits FeedBase
    Implements IDocumentLoadingFeed

    Private _fileName As String

    Public Sub New(fileName As String, source As DocumentContext)
        MyBase.New("Document is being loaded.", source, TraceLevel.Info)
        _fileName = fileName

    End Sub

    Public ReadOnly Property FileName As String Implements IDocumentLoadingFeed.FileName
        Get
            Return _fileName
        End Get
    End Property

End Class
