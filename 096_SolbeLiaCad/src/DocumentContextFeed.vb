' Defines the feed records that a document context publishes. A base feed carries the context type
' and the document path at verbose trace level and adds both to its XML form. Two subclasses for
' creation and disposal differ only by type, so observers tell the events apart by the feed's
' class. The constructors are Friend, so only this assembly creates these feeds.
Imports SolbeLia.Library
Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad

Public Class DocumentContextFeed
Inherits FeedBase
Implements IDocumentContextFeed

Private _contextType As DocumentContextType
Private _documentPath As String

Friend Sub New(message As String, source As String, contextType As DocumentContextType, documentPath As String)
    MyBase.New(message, source, TraceLevel.Verbose)
    _documentPath = documentPath
    _contextType = contextType

End Sub

Public ReadOnly Property ContextType As DocumentContextType
    Get
        Return _contextType
    End Get

End Property

Public ReadOnly Property DocumentPath As String
    Get
        Return _documentPath
    End Get

End Property

Public ReadOnly Property FileName As String Implements IDocumentContextFeed.FileName
    Get
        ' A null or empty path yields an empty string rather than Nothing. Otherwise the last path
        ' segment is returned, so C:\work\bracket.prt gives bracket.prt.
        If String.IsNullOrEmpty(_documentPath) Then Return String.Empty
        Return System.IO.Path.GetFileName(_documentPath)
    End Get
End Property

''' <summary>
''' Appends ContextType as the enum member's name and DocumentPath after the content that the base
''' element already holds.
''' </summary>
Public Overrides Function ToXml() As System.Xml.Linq.XElement
    Dim element As XElement = MyBase.ToXml()
    element.Add(New XElement("ContextType", _contextType.ToString))
    element.Add(New XElement("DocumentPath", _documentPath))
    Return element

End Function
End Class

Public Class DocumentCreatedFeed
Inherits DocumentContextFeed

Friend Sub New(message As String, source As String, contextType As DocumentContextType, documentPath As String)
    MyBase.New(message, source, contextType, documentPath)
End Sub
End Class
Public Class DocumentDisposedFeed
Inherits DocumentContextFeed

Friend Sub New(message As String, source As String, contextType As DocumentContextType, documentPath As String)
    MyBase.New(message, source, contextType, documentPath)
End Sub
End Class
