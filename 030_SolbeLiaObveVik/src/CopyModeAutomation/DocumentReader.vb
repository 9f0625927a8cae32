' Walks a CAD document's structure from one root document. Each component, referenced file and
' drawing with the same name is loaded once, and a feed item is published for each new document
' and each parent-child link. DoWork picks the root, which is either the explicit path or the cad
' session's active document. It then hands off to ReadComponents for the configuration tree,
' ReadReferencedDocuments for file-level references and FindDrawings for nearby drawings, and
' these three call each other recursively. The shared DocumentDictionary is keyed by lowercase
' file name; it keeps a document from being opened twice and ends the recursion on cycles.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.ObveVik.CopyMode
Imports SolbeLia.Library
Imports SolbeLia.Library.Diagnostics
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration

Namespace CopyModeAutomation

''' <summary>
''' Worker that reads document and referenced files, excluding virtual components, based on provided options.
''' </summary>
Public Class DocumentReader
  Inherits Worker(Of IFeed)

  ''' <summary>
  ''' Replaced by the caller's dictionary in the constructor, so the caller sees every document
  ''' read. Keys drop the folder, so two files with the same name in different folders share one
  ''' entry.
  ''' </summary>
  Private _documents As New DocumentDictionary
  Private _documentContextService As IDocumentContextService
  Private _rootDocumentPath As String
  Private _includeSuppressedComponents As Boolean
  Private _includeReferencedDocuments As Boolean
  ''' <summary>
  ''' Only steers the walk started from the root; ReadComponents always passes False for the
  ''' documents it opens.
  ''' </summary>
  Private _recurseReferencedDocuments As Boolean = True
  Private _findDrawingsInDocumentFolder As Boolean
  Private _findDrawingsInSubFolders As Boolean
  ''' <summary>
  ''' Search-pattern suffixes, built on first use by GetFilters and then reused.
  ''' </summary>
  Private _filters() As String

  Public Sub New(documents As DocumentDictionary)
    MyBase.New("Read document structure")
    _documents = documents

    ' Resolved once here and used by ReadComponents, FindDrawings and GetFilters.
    _documentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)
  End Sub

  ''' <summary>
  ''' When null or empty, DoWork reads the cad session's active document instead.
  ''' </summary>
  Public Property RootDocumentPath As String
    Get
      Return _rootDocumentPath
    End Get
    Set(value As String)
      _rootDocumentPath = value
    End Set
  End Property

  Public Property IncludeSuppressedComponents As Boolean
    Get
      Return _includeSuppressedComponents
    End Get
    Set(value As Boolean)
      _includeSuppressedComponents = value
    End Set
  End Property

  Public Property IncludeReferencedDocuments As Boolean
    Get
      Return _includeReferencedDocuments
    End Get
    Set(value As Boolean)
      _includeReferencedDocuments = value
    End Set
  End Property

  Public Property RecurseReferencedDocuments As Boolean
    Get
      Return _recurseReferencedDocuments
    End Get
    Set(value As Boolean)
      _recurseReferencedDocuments = value
    End Set
  End Property

  Public Property FindDrawingsInDocumentFolder As Boolean
    Get
      Return _findDrawingsInDocumentFolder
    End Get
    Set(value As Boolean)
      _findDrawingsInDocumentFolder = value
    End Set
  End Property

  Public Property FindDrawingsInSubFolder As Boolean
    Get
      Return _findDrawingsInSubFolders
    End Get
    Set(value As Boolean)
      _findDrawingsInSubFolders = value
    End Set
  End Property

  ''' <summary>
  ''' Stops the whole read with a UserFriendlyException when there is no cad session, no active
  ''' document, or the explicit path reads as Nothing. Otherwise it registers the root and then
  ''' walks drawings, components and references in that order.
  ''' </summary>
  Protected Overrides Sub DoWork()

    Dim documentContextService As IDocumentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)
    Dim rootDocument As IDocument = Nothing

    If String.IsNullOrEmpty(_rootDocumentPath) Then
      Dim context As IDocumentContext = documentContextService.GetContext(DocumentContextType.ActiveDocument)
      If context Is Nothing Then
        Throw New UserFriendlyException("Failed to get active document: cad session is not open.")
      End If

      If String.IsNullOrEmpty(context.ActiveDocumentPath) Then
        Throw New UserFriendlyException("Failed to start reading document: no active document.")
      End If
      rootDocument = documentContextService.CreateDocumentReader(context.ActiveDocumentPath).Read
    Else
      rootDocument = documentContextService.CreateDocumentReader(_rootDocumentPath).Read
      If rootDocument Is Nothing Then
        Throw New UserFriendlyException($"Failed to get document {_rootDocumentPath}: file not found.")
      End If
    End If
    ' The root is registered before anything below it is walked, so a component or reference that
    ' points back at the root hits the dictionary and is not reopened.
    _documents.Add(rootDocument.FileName.ToLower, rootDocument)

    ' A document with no features is passed to UpdateDocument; every newly opened child gets the
    ' same check.
    If rootDocument.Features.Count = 0 Then
      UpdateDocument(rootDocument)
    End If

    NotifyOnNext(New DocumentFeed($"Reading document {rootDocument.FileName}", Me.GetType.Name, rootDocument))

    If _findDrawingsInDocumentFolder Then
      FindDrawings(rootDocument)
    End If

    ' Drawings have no component tree, so only other types are walked, starting from the
    ' configuration active when the root was read.
    If rootDocument.Type <> DocumentType.Drawing Then
      ReadComponents(rootDocument, rootDocument.ActiveConfiguration.Name)
    End If

    If _includeReferencedDocuments Then
      ReadReferencedDocuments(rootDocument, _recurseReferencedDocuments)
    End If

  End Sub

  ''' <summary>
  ''' Times the update with a TimeMeasure named after the file and reports it as an Info feed; the
  ''' measure ends when the Using block exits.
  ''' </summary>
  Private Sub UpdateDocument(ByVal document As IDocument)

    Using measure As New Library.Diagnostics.TimeMeasure("Updating document " & document.FileName)
      NotifyOnNext(New FeedBase($"Updating document {document.FileName}...", Me.GetType.Name, System.Diagnostics.TraceLevel.Info))
    End Using

  End Sub

  ''' <summary>
  ''' Depth-first walk of one configuration's component references. A reference is skipped if it is
  ''' virtual, or suppressed while suppressed components are excluded. A file already in the
  ''' dictionary only yields a link feed. Otherwise the file is opened, registered, announced and
  ''' walked in turn with the configuration that the reference names. A Nothing configuration name
  ''' means the document's active configuration.
  ''' </summary>
  Private Sub ReadComponents(ByVal parentDocument As IDocument, configurationName As String)
    If configurationName Is Nothing Then
      configurationName = parentDocument.ActiveConfiguration.Name
    End If

    Dim childDocument As IDocument
    Dim configuration As IConfiguration = parentDocument.Configurations(configurationName)
    ' Only reports an Info feed; nothing in the document is changed here.
    If parentDocument.Type = DocumentType.Part And configuration.ReferencedDocuments.Count = 0 Then
      NotifyOnNext(New FeedBase($"Updating components of {configuration.Name}@{parentDocument.FileName}", Me.GetType.Name, System.Diagnostics.TraceLevel.Info))
    End If

    Dim references As IEnumerable(Of IDocumentReference) = configuration.CreateReferenceReader.Read
    For Each reference In references
      ' Checked once per reference; returning leaves already registered documents in the
      ' dictionary.
      If IsCanceled Then Return

      If _includeSuppressedComponents = False AndAlso reference.IsSuppressed Then
        Continue For
      End If

      If reference.IsVirtual Then
        Continue For
      End If

      Dim referencedDocument As IDocument = Nothing

      ' Example: C:\A\Bracket.prt and D:\B\bracket.prt both give the key bracket.prt, so the
      ' second is treated as already read.
      Dim key As String = System.IO.Path.GetFileName(reference.ReferencedDocumentPath).ToLower
      If _documents.ContainsKey(key) Then
        referencedDocument = _documents(key)

        ' For a known document the link is still reported with this reference's suppression state,
        ' but the document's subtree is not walked again.
        NotifyOnNext(New DocumentReferenceFeed($"Reading document ({referencedDocument.Context.ContextType}) {parentDocument.FileName} -> {referencedDocument.FileName}", Me.GetType.Name, DocumentReferenceType.Component, parentDocument, referencedDocument, reference.IsSuppressed))
      Else
        childDocument = Nothing
        ' A Nothing read falls back to ResolveMissingReference relative to the parent. An
        ' OpeningDocumentFailedException from either call becomes an Error feed and leaves
        ' childDocument Nothing, so the reference is handled as missing below.
        Try
          childDocument = _documentContextService.CreateDocumentReader(reference.ReferencedDocumentPath).Read
          If childDocument Is Nothing Then
            childDocument = _documentContextService.ResolveMissingReference(parentDocument, reference.ReferencedDocumentPath).Read(System.Threading.CancellationToken.None)
          End If
        Catch ex As OpeningDocumentFailedException
          NotifyOnNext(New FeedBase($"Failed to open document {reference.ReferencedDocumentPath}", Me.GetType.Name, System.Diagnostics.TraceLevel.Error))
        End Try

        If childDocument Is Nothing Then
          ' Missing children get a Missing link feed carrying the unresolved path and are not
          ' registered, so a later reference to the same file tries to open it again.
          NotifyOnNext(New DocumentReferenceFeed($"Missing reference {parentDocument.FileName} -> {reference.ReferencedDocumentPath}", Me.GetType.Name, parentDocument, reference.ReferencedDocumentPath))
          Continue For
        End If

        ' Add reference
        _documents.Add(key, childDocument)
        ' The child was registered just above, before any recursion, so a cycle back to it stops
        ' at the dictionary check.
        If childDocument.Features.Count = 0 Then
          UpdateDocument(childDocument)
        End If

        NotifyOnNext(New DocumentFeed($"Reading document {childDocument.FileName}", Me.GetType.Name, childDocument))
        NotifyOnNext(New DocumentReferenceFeed($"Reading document ({childDocument.Context.ContextType}) {parentDocument.FileName} -> {childDocument.FileName}", Me.GetType.Name, DocumentReferenceType.Component, parentDocument, childDocument, reference.IsSuppressed))

        If _findDrawingsInDocumentFolder Then
          FindDrawings(childDocument)
        End If

        ' Uses the configuration this reference points at, not the child's active one. The child's
        ' own referenced documents are then read one level only.
        ReadComponents(childDocument, reference.ReferencedConfigurationName)
        If _includeReferencedDocuments Then
          ReadReferencedDocuments(childDocument, False)
        End If
      End If
    Next

  End Sub

  ''' <summary>
  ''' Reads the file-level references that GetReferencedDocuments returns. Lookup, opening, fallback
  ''' and registration work as in ReadComponents, but there are no suppression or virtual checks and
  ''' every link is reported as not suppressed. With recurse True, each newly opened document has
  ''' its own references read as well; documents already known are never revisited, which bounds the
  ''' recursion.
  ''' </summary>
  Private Sub ReadReferencedDocuments(ByVal document As IDocument, recurse As Boolean)
    Dim documentContextService As IDocumentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)

    ' One measure covers the whole loop, including any nested recursive calls.
    Using measure = New Library.Diagnostics.TimeMeasure("Getting referenced documents")
      Dim referenced As IEnumerable(Of String) = document.GetReferencedDocuments
      For Each referencedPath In referenced
        If IsCanceled Then Return

        Dim referencedDocument As IDocument = Nothing

        Dim key As String = System.IO.Path.GetFileName(referencedPath).ToLower
        If _documents.ContainsKey(key) Then
          referencedDocument = _documents(key)

          NotifyOnNext(New DocumentReferenceFeed($"Reading document ({document.Context.ContextType}) {document.FileName} -> {referencedDocument.FileName}", Me.GetType.Name, DocumentReferenceType.Component, document, referencedDocument, False))
        Else
          referencedDocument = Nothing
          Try
            referencedDocument = documentContextService.CreateDocumentReader(referencedPath).Read
            If referencedDocument Is Nothing Then
              referencedDocument = documentContextService.ResolveMissingReference(document, referencedPath).Read(System.Threading.CancellationToken.None)
            End If
          Catch ex As OpeningDocumentFailedException
            NotifyOnNext(New FeedBase($"Failed to open document {referencedPath}", Me.GetType.Name, System.Diagnostics.TraceLevel.Error))
          End Try

          If referencedDocument Is Nothing Then
            NotifyOnNext(New DocumentReferenceFeed($"Missing reference {document.FileName} -> {referencedPath}", Me.GetType.Name, document, referencedPath))
          Else
            ' Add reference
            _documents.Add(key, referencedDocument)
            If referencedDocument.Features.Count = 0 Then
              UpdateDocument(referencedDocument)
            End If

            NotifyOnNext(New DocumentFeed($"Reading document {referencedDocument.FileName}", Me.GetType.Name, referencedDocument))

            NotifyOnNext(New DocumentReferenceFeed($"Reading document ({document.Context.ContextType}) {document.FileName} -> {referencedDocument.FileName}", Me.GetType.Name, DocumentReferenceType.Component, document, referencedDocument, False))

            If _findDrawingsInDocumentFolder Then
              FindDrawings(referencedDocument)
            End If

            ' The nested call always passes True, so once the walk is recursive every level below
            ' it is too.
            If recurse Then
              ReadReferencedDocuments(referencedDocument, True)
            End If
          End If
        End If
      Next
    End Using

  End Sub

  ''' <summary>
  ''' Searches only the document's own folder (TopDirectoryOnly) for files named after the document
  ''' with a drawing extension. Example: if GetFileExtension returns ".drw", then
  ''' C:\Work\Bracket.prt gives the pattern Bracket.drw. Each drawing found is opened, registered,
  ''' updated and has its references read recursively.
  ''' </summary>
  Private Sub FindDrawings(document As IDocument)
    ' A path with no folder part, such as a bare file name, leaves nothing to search.
    If String.IsNullOrEmpty(System.IO.Path.GetDirectoryName(document.FullPath)) Then
      Return
    End If

    NotifyOnNext(New FeedBase($"Searching for drawings of {document.FileName}...", Me.GetType.Name, System.Diagnostics.TraceLevel.Info))

    Dim drawingDirectory As New System.IO.DirectoryInfo(System.IO.Path.GetDirectoryName(document.FullPath))
    Dim drawings As List(Of System.IO.FileInfo) = GetPotentialReferencingDocumentsIn(drawingDirectory, document.FileName, System.IO.SearchOption.TopDirectoryOnly)
    For Each drawingFile In drawings
      If IsCanceled Then Return
      If _documents.ContainsKey(drawingFile.Name.ToLower) Then
        Return
      End If

      Dim drawingDocument As IDocument = Nothing
      Try
        drawingDocument = _documentContextService.CreateDocumentReader(drawingFile.FullName).Read
        If drawingDocument Is Nothing Then
          drawingDocument = _documentContextService.ResolveMissingReference(document, drawingFile.FullName).Read(System.Threading.CancellationToken.None)
        End If
      Catch ex As OpeningDocumentFailedException
        NotifyOnNext(New FeedBase($"Failed to open document {drawingFile.FullName}", Me.GetType.Name, System.Diagnostics.TraceLevel.Error))
      End Try
      If drawingDocument IsNot Nothing Then
        _documents.Add(drawingFile.Name.ToLower, drawingDocument)
        ' Unlike other documents, a drawing found here is always updated, whatever its feature
        ' count.
        UpdateDocument(drawingDocument)

        NotifyOnNext(New DocumentFeed($"Reading document {drawingDocument.FileName}", Me.GetType.Name, drawingDocument))

        ' Pulls in the models the drawing references; those already known, such as the document
        ' that led here, only yield link feeds.
        ReadReferencedDocuments(drawingDocument, True)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Makes one GetFiles call per filter and appends the results in filter order, so a file matching
  ''' two filters would be listed twice.
  ''' </summary>
  Private Function GetPotentialReferencingDocumentsIn(di As System.IO.DirectoryInfo, documentFileName As String, searchOption As System.IO.SearchOption) As List(Of System.IO.FileInfo)
    Dim files As New List(Of System.IO.FileInfo)
    Dim searchPattern As String
    For Each filter As String In GetFilters()
      searchPattern = $"{System.IO.Path.GetFileNameWithoutExtension(documentFileName)}{filter}"
      files.AddRange(di.GetFiles(searchPattern, searchOption))
    Next

    Return files
  End Function

  ''' <summary>
  ''' Built on the first call and cached after that; derived types can override it to search for
  ''' more suffixes. It relies on _documentContextService, which Dispose clears.
  ''' </summary>
  Protected Overridable Function GetFilters() As String()
    If _filters Is Nothing Then
      Dim filters As New List(Of String)
      filters.Add(_documentContextService.GetFileExtension(DocumentType.Drawing))
      _filters = filters.ToArray
    End If

    Return _filters
  End Function

  ''' <summary>
  ''' Base disposal runs first, then the service reference is dropped.
  ''' </summary>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    MyBase.Dispose(disposing)

    _documentContextService = Nothing
  End Sub
End Class

''' <summary>
''' Feed item announcing a document that the reader has just registered, carrying the document
''' itself.
''' </summary>
Public Class DocumentFeed
  Inherits FeedBase

  Private _document As IDocument

  Public Sub New(message As String, source As Object, document As IDocument)
    MyBase.New(message, source)
    _document = document
  End Sub

  Public ReadOnly Property Document As IDocument
    Get
      Return _document
    End Get
  End Property

End Class

''' <summary>
''' Feed item for a parent-child link: either a resolved link with both documents and the
''' suppression state, or a Missing link with only the parent and the unresolved path.
''' </summary>
Public Class DocumentReferenceFeed
  Inherits FeedBase

  Private _parentDocument As IDocument
  Private _childDocument As IDocument
  Private _isSuppressed As Boolean
  Private _referenceType As DocumentReferenceType
  Private _missingReferencePath As String

  ''' <summary>
  ''' Resolved-link form; MissingReferencePath stays Nothing.
  ''' </summary>
  Public Sub New(message As String, source As Object, referenceType As DocumentReferenceType, parentDocument As IDocument, childDocument As IDocument, isSuppressed As Boolean)
    MyBase.New(message, source)
    _parentDocument = parentDocument
    _childDocument = childDocument
    _isSuppressed = isSuppressed
    _referenceType = referenceType
  End Sub

  ''' <summary>
  ''' Missing-link form; ChildDocument stays Nothing and ReferenceType is set to Missing.
  ''' </summary>
  Public Sub New(message As String, source As Object, parentDocument As IDocument, missingReferencePath As String)
    MyBase.New(message, source)
    _parentDocument = parentDocument
    _missingReferencePath = missingReferencePath
    _isSuppressed = IsSuppressed
    _referenceType = DocumentReferenceType.Missing
  End Sub

  Public ReadOnly Property ParentDocument As IDocument
    Get
      Return _parentDocument
    End Get
  End Property

  Public ReadOnly Property ChildDocument As IDocument
    Get
      Return _childDocument
    End Get
  End Property

  Public ReadOnly Property IsSuppressed As Boolean
    Get
      Return _isSuppressed
    End Get
  End Property

  Public ReadOnly Property ReferenceType As DocumentReferenceType
    Get
      Return _referenceType
    End Get
  End Property

  Public ReadOnly Property MissingReferencePath As String
    Get
      Return _missingReferencePath
    End Get
  End Property

End Class

End Namespace
