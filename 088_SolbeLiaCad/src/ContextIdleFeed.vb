' Defines feeds for changes in the active document context: an idle context, no active document, a
' changed active document, and a document being opened or closed. The context feeds carry a source
' name and a context type. The document feeds are created without a Document object and keep the
' file name they are given, all at info trace level.
Imports SolbeLia.Interfaces.Cad

Public Class ContextIdleFeed
    Inherits DocumentContextFeed
    Implements IContextIdleFeed


    Public Sub New(source As String, contextType As DocumentContextType)
        MyBase.New("Context idle.", source, contextType, "")
    End Sub


End Class

Public Class NoActiveDocumentFeed
    Inherits DocumentContextFeed
    Implements INoActiveDocumentFeed


    ''' <summary>
    ''' Uses the same message text as ContextIdleFeed, so only the implemented interface tells the
    ''' two apart.
    ''' </summary>
    Public Sub New(source As String, contextType As DocumentContextType)
        MyBase.New("Context idle.", source, contextType, "")
    End Sub


End Class

Public Class ActiveDocumentChangedFeed
    Inherits DocumentFeed
    Implements IActiveDocumentChangedFeed

    Private _documentType As DocumentType
    Private _fileName As String

    Public Sub New(fileName As String, documentType As DocumentType, source As Object)
        ' No Document is passed to the base, so FileName comes from the stored argument rather
        ' than from a document path.
        MyBase.New(Nothing, "Active document changed.", source, TraceLevel.Info)
        _fileName = fileName
        _documentType = documentType
    End Sub

    Public ReadOnly Property DocumentType As DocumentType Implements IActiveDocumentChangedFeed.DocumentType
        Get
            Return _documentType
        End Get
    End Property

    Public Overrides ReadOnly Property FileName As String
        Get
            Return _fileName
        End Get
    End Property
End Class

Public Class DocumentOpenedFeed
    Inherits DocumentFeed
    Implements IDocumentOpenedFeed

    Public Sub New(fileName As String, source As Object)
        MyBase.New(Nothing, "Document opened.", source, TraceLevel.Info)
        _fileName = fileName
    End Sub

    Private _fileName As String

    Public Overrides ReadOnly Property FileName As String Implements IDocumentOpenedFeed.FileName
        Get
            Return _fileName
        End Get
    End Property
End Class

Public Class DocumentClosedFeed
    Inherits DocumentFeed
    Implements IDocumentClosedFeed

    ''' <summary>
    ''' The reason is stored as given and returned unchanged through Reason.
    ''' </summary>
    Public Sub New(fileName As String, reason As Integer, source As Object)
        MyBase.New(Nothing, "Document closed.", source, TraceLevel.Info)
        _fileName = fileName
        _reason = reason
    End Sub

    Private _fileName As String

    Public Overrides ReadOnly Property FileName As String Implements IDocumentClosedFeed.FileName
        Get
            Return _fileName
        End Get
    End Property

    Private _reason As Integer

    Public ReadOnly Property Reason As Integer Implements IDocumentClosedFeed.Reason
        Get
            Return _reason
        End Get
    End Property
End Class
