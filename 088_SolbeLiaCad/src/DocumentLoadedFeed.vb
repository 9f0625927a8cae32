' Reports that a document finished loading. Unlike the document feeds it derives from FeedBase,
' takes a DocumentContext as source and keeps only the file name it is given.
Imports System.Diagnostics
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Public Class DocumentLoadedFeed
    Inherits FeedBase
    Implements IDocumentLoadedFeed


    Private _fileName As String

    Public Sub New(fileName As String, source As DocumentContext)
        MyBase.New("Document was loaded.", source, TraceLevel.Info)
        _fileName = fileName
    End Sub

    Public ReadOnly Property FileName As String Implements IDocumentLoadedFeed.FileName
        Get
            Return _fileName
        End Get
    End Property


End Class
