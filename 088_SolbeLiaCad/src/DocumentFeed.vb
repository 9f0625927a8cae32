Imports SolbeLia.Interfaces.Cad
Imports System.Diagnostics
Imports SolbeLia.Library

''' <summary>
''' Base class for feeds that are related to a CAD document.
''' </summary>
Public Class DocumentFeed
    Inherits FeedBase
    Implements IDocumentFeed

    ''' <summary>
    ''' Set once by the constructor. FileName reads it on every call, so a feed built with no
    ''' document throws when FileName is read.
    ''' </summary>
    Private _document As IDocument
    ''' <summary>
    ''' Creates a new document feed.
    ''' </summary>
    ''' <param name="document">The document that will be put into the feed.</param>
    ''' <param name="message">A message that will be emitted to the feed.</param>
    ''' <param name="source">Source of the message.</param>
    Friend Sub New(document As IDocument, message As String, source As Object, level As TraceLevel)
        MyBase.New(message, source, level)
        _document = document
    End Sub

    ''' <summary>
    ''' Returns the document that is being opened
    ''' </summary>
    ''' <value>The document.</value>
    Public ReadOnly Property Document As IDocument Implements IDocumentFeed.Document
        Get
            Return _document
        End Get
    End Property

    ''' <summary>
    ''' Returns the filename of the current document.
    ''' </summary>
    ''' <value>
    ''' Name of the file.
    ''' </value>
    Public Overridable ReadOnly Property FileName As String Implements IDocumentFeed.FileName
        Get
            Return _document.FileName
        End Get
    End Property
End Class

''' <summary>
''' Feed that indicates when the reading of the document starts.
''' </summary>
Public Class StartReadingDocumentFeed
    Inherits DocumentFeed

    ''' <summary>
    ''' Creates a new feed that indicates a document is being opened.
    ''' </summary>
    ''' <param name="document"></param>
    Public Sub New(document As IDocument)
        ' document.FileName is evaluated before the base constructor runs, so a null document
        ' throws here. The document itself is also passed as the message source.
        MyBase.New(document, $"Starting to read document {document.FileName}", document, TraceLevel.Info)
    End Sub
End Class

''' <summary>
''' Feed that indicates when the read of the document has been completed.
''' </summary>
Public Class FinishReadingDocumentFeed
    Inherits DocumentFeed

    ''' <summary>
    ''' Creates a new feed that indicates a document has been read.
    ''' </summary>
    ''' <param name="document"></param>
    Public Sub New(document As IDocument)
        ' Mirrors StartReadingDocumentFeed: the level and the source are the same, and only
        ' the message differs.
        MyBase.New(document, $"Finished reading document {document.FileName}", document, TraceLevel.Info)
    End Sub
End Class
