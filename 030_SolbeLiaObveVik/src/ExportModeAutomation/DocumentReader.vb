' Walks a CAD document graph for export, starting from an explicit path or from the CAD session's
' active document. Each document is read at most once and stored in a shared dictionary keyed by
' its lowercased path. A `DocumentReferenceFeed` is emitted for the root and for every
' parent-to-child link visited. DoWork reads the root, then TraverseComponents recurses through
' component features, following configuration-specific parameters. TraverseReferencedDocuments and
' FindDrawings add file references and same-name drawings from the document's own folder. Option
' flags choose which of these paths run, and cancellation is checked before each item in every
' loop.
Imports System.IO
Imports System.Reactive.Linq
Imports SolbeLia.Interfaces.ObveVik
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Interfaces.Application
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Common.Configuration
Imports System.Reactive.Subjects

Namespace ExportModeAutomation

Public Class DocumentReader
  Inherits Worker(Of IFeed)

#Region "State"
    Private _rootDocumentPath As String
    Private _recurseSuppressedComponents As Boolean
    Private _readReferencedDocuments As Boolean
    Private _recurseReferencedDocuments As Boolean
    Private _findDrawingsInDocumentFolder As Boolean
    Private _findDrawingsInSubFolders As Boolean
    ''' <summary>
    ''' The constructor replaces this with the caller's dictionary. Keys are lowercased paths and
    ''' each Add is guarded by ContainsKey, so "C:\Work\Top.asm" and "c:\work\top.asm" resolve to
    ''' one entry.
    ''' </summary>
    Private _documents As DocumentDictionary = New DocumentDictionary
    Private _documentContextService As IDocumentContextService
#End Region

#Region "Constructors"
    Public Sub New(documents As DocumentDictionary)
        MyBase.New("Read document structure")
        _documents = documents
        ' Resolved once from the container for use during traversal; Dispose clears it.
        _documentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)()
    End Sub
#End Region

#Region "Properties"
    Public Property RootDocumentPath As String
        Get
            Return _rootDocumentPath
        End Get
        Set(ByVal value As String)
            _rootDocumentPath = value
        End Set
    End Property

    Public Property RecurseSuppressedComponents As Boolean
        Get
            Return _recurseSuppressedComponents
        End Get
        Set(ByVal value As Boolean)
            _recurseSuppressedComponents = value
        End Set
    End Property

    Public Property ReadReferencedDocuments As Boolean
        Get
            Return _readReferencedDocuments
        End Get
        Set(ByVal value As Boolean)
            _readReferencedDocuments = value
        End Set
    End Property

    Public Property RecurseReferencedDocuments As Boolean
        Get
            Return _recurseReferencedDocuments
        End Get
        Set(ByVal value As Boolean)
            _recurseReferencedDocuments = value
        End Set
    End Property

    Public Property FindDrawingsInDocumentFolder As Boolean
        Get
            Return _findDrawingsInDocumentFolder
        End Get
        Set(ByVal value As Boolean)
            _findDrawingsInDocumentFolder = value
        End Set
    End Property

    Public Property FindDrawingsInSubFolder As Boolean
        Get
            Return _findDrawingsInSubFolders
        End Get
        Set(ByVal value As Boolean)
            _findDrawingsInSubFolders = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Picks the root from `_rootDocumentPath`, or from the CAD session when the path is empty. It
    ''' throws `UserFriendlyException` when there is no session, no active document or no such file.
    ''' </summary>
    Protected Overrides Sub DoWork()
        Dim documentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)()
        Dim document As IDocument = Nothing
        If String.IsNullOrEmpty(_rootDocumentPath) Then
            'Get current document root
            Dim cadSessionContext = documentContextService.GetContext(DocumentContextType.CadSession)
            If cadSessionContext Is Nothing Then
                Throw New UserFriendlyException("Failed to get active document: cad session is not open.")
            End If
            If String.IsNullOrEmpty(cadSessionContext.ActiveDocumentPath) Then
                Throw New UserFriendlyException("Failed to start reading document: no active document.")
            End If
            ' The service is itself an IDocumentContext (IDocumentContextService inherits it).
            document = documentContextService.CreateDocumentReader(cadSessionContext.ActiveDocumentPath).Read()
        Else
            If Not File.Exists(_rootDocumentPath) Then
                Throw New UserFriendlyException(String.Format("Failed to get document {0}: file not found.", _rootDocumentPath))
            End If
            document = documentContextService.CreateDocumentReader(_rootDocumentPath).Read()
        End If
        ' The root is registered first, so a component or reference pointing back to it reuses
        ' this entry and does not recurse again.
        _documents.Add(document.FullPath.ToLower(), document)
        UpdateDocument(document)
        ' The root feed has no parent document and is never marked suppressed.
        NotifyOnNext(New DocumentReferenceFeed(String.Format("Reading document ({0}) {1}", document.Context.ContextType, document.FileName), Me.GetType().Name, Interfaces.ObveVik.CopyMode.DocumentReferenceType.Rcfs, Nothing, document, False))
        ' Non-drawings go through component traversal, which reads references itself when enabled.
        ' For a drawing, only its references are read, and only if that option is set.
        If document.Type <> DocumentType.Drawing Then
            TraverseComponents(document, Nothing)
        ElseIf _readReferencedDocuments Then
            TraverseReferencedDocuments(document)
        End If
    End Sub


    Private Sub DoNothing()

    End Sub

    Private Sub UpdateDocument(document As IDocument)
        ' Returns immediately when the document already has features loaded.
        If document.Features.Count > 0 Then
            Return
        End If
        Using New Library.Diagnostics.TimeMeasure("Updating document " & document.FileName)
        End Using

    End Sub

    ''' <summary>
    ''' A Nothing configuration means the parent's active configuration is used. Children instead
    ''' receive the configuration their component refers to.
    ''' </summary>
    Private Sub TraverseComponents(parentDocument As IDocument, configurationName As String)
        UpdateDocument(parentDocument)
        If _findDrawingsInDocumentFolder Then
            FindDrawings(parentDocument)
        End If
        If configurationName Is Nothing Then
            configurationName = parentDocument.ActiveConfiguration.Name
        End If
        ' This is a deferred LINQ query over the parent's features, keeping only component
        ' features.
        Dim components = From feature In parentDocument.Features.Values
                         Where feature.Type = FeatureType.Component
                         Select feature

        For Each component In components
            If IsCanceled Then
                Return
            End If
            Dim isSuppressed As Boolean
            Dim path As String
            Dim configuration As String
            Dim pathParameter As IParameter
            Dim configurationParameter As IParameter
            Dim suppressionStateParameter As IParameter
            Dim childDocument As IDocument
            Dim newDocument As IDocument
            Using New Library.Diagnostics.TimeMeasure("Reading component parameter values")
                Using New Library.Diagnostics.TimeMeasure("Reading ReferencedDocumentName")
                    ' Tries the value for the given configuration first and falls back to the
                    ' configuration-independent parameter when it is empty. For example, a
                    ' component with no path for "Default" uses its general
                    ' ReferencedDocumentName.
                    pathParameter = component.Parameter("ReferencedDocumentName", configurationName)
                    If String.IsNullOrEmpty(pathParameter.Value) Then
                        pathParameter = component.Parameter("ReferencedDocumentName")
                    End If
                    path = pathParameter.Value
                End Using
                Using New Library.Diagnostics.TimeMeasure("Reading ReferencedConfigurationName")
                    configurationParameter = component.Parameter("ReferencedConfigurationName", configurationName)
                    If String.IsNullOrEmpty(configurationParameter.Value) Then
                        configurationParameter = component.Parameter("ReferencedConfigurationName")
                    End If
                    configuration = configurationParameter.Value
                End Using
                Using New Library.Diagnostics.TimeMeasure("Reading SuppressionState")
                    suppressionStateParameter = component.Parameter("SuppressionState", configurationName)
                    ' Unlike the two lookups above, the fallback happens only on Nothing, not on
                    ' an empty value. The result is then converted implicitly to Boolean.
                    If suppressionStateParameter.Value Is Nothing Then
                        suppressionStateParameter = component.Parameter("SuppressionState")
                    End If
                    isSuppressed = suppressionStateParameter.Value
                End Using
            End Using
            ' Unsuppressed components are always followed; suppressed ones only when
            ' `_recurseSuppressedComponents` is set.
            If _recurseSuppressedComponents OrElse Not isSuppressed Then
                ' A child that was already read still produces a link feed but is not traversed
                ' again, which ends cycles and shared subassemblies.
                If _documents.ContainsKey(path.ToLower) Then
                    childDocument = _documents(path.ToLower)
                    NotifyOnNext(New DocumentReferenceFeed(String.Format("Reading document ({0}) {1} -> {2}", childDocument.Context.ContextType, parentDocument.FileName, childDocument.FileName), Me.GetType().Name, Interfaces.ObveVik.CopyMode.DocumentReferenceType.Rcfs, parentDocument, childDocument, isSuppressed))
                Else
                    newDocument = Nothing
                    newDocument = _documentContextService.CreateDocumentReader(path).Read()
                    _documents.Add(newDocument.FullPath.ToLower, newDocument)
                    NotifyOnNext(New DocumentReferenceFeed(String.Format("Reading document ({0}) {1} -> {2}", newDocument.Context.ContextType, parentDocument.FileName, newDocument.FileName), Me.GetType().Name, Interfaces.ObveVik.CopyMode.DocumentReferenceType.Rcfs, parentDocument, newDocument, isSuppressed))
                    ' A newly read child is traversed depth-first in the configuration the
                    ' component references.
                    TraverseComponents(newDocument, configuration)
                End If
            End If

        Next
        ' References are read after the components, for every document this method traverses.
        If _readReferencedDocuments Then
            TraverseReferencedDocuments(parentDocument)
        End If
    End Sub

    ''' <summary>
    ''' Emits one feed per referenced path. It recurses only into documents read here for the first
    ''' time, and only when `_recurseReferencedDocuments` is set.
    ''' </summary>
    Private Sub TraverseReferencedDocuments(parent As IDocument)
        Dim documentContextService = EnterpriseLibraryContainer.Current.GetInstance(Of IDocumentContextService)()
        Dim referencedDocuments As IEnumerable(Of String)
        Dim path As String
        Dim document As IDocument
        Dim recurse As Boolean
        Using New Library.Diagnostics.TimeMeasure("Getting referenced documents")
            referencedDocuments = parent.GetReferencedDocuments

            For Each path In referencedDocuments
                If IsCanceled Then
                    Return
                End If
                If _documents.ContainsKey(path.ToLower) Then
                    document = _documents(path.ToLower)
                    recurse = False
                Else
                    document = documentContextService.CreateDocumentReader(path).Read()
                    UpdateDocument(document)
                    ' Keyed by the lowercased path returned by GetReferencedDocuments, not by the
                    ' document's FullPath.
                    _documents.Add(path.ToLower, document)
                    recurse = _recurseReferencedDocuments
                End If
                NotifyOnNext(New DocumentReferenceFeed(String.Format("Reading document ({0}) {1} -> {2}", parent.Context.ContextType, parent.FileName, document.FileName), Me.GetType().Name, Interfaces.ObveVik.CopyMode.DocumentReferenceType.Rcfs, parent, document, False))
                If recurse Then
                    TraverseReferencedDocuments(document)
                End If

            Next
        End Using
    End Sub

    ''' <summary>
    ''' Looks for files in the document's own folder whose name matches the document and whose
    ''' extension is a drawing extension. For example, "C:\Work\Part1.prt" with a filter ".drw"
    ''' searches for "Part1.drw".
    ''' </summary>
    Private Sub FindDrawings(document As IDocument)
        ' A path with no directory part ends the search without touching the file system.
        If String.IsNullOrEmpty(IO.Path.GetDirectoryName(document.FullPath)) Then
            Return
        End If
        Dim di = New DirectoryInfo(IO.Path.GetDirectoryName(document.FullPath))
        Dim fileList As List(Of FileInfo) = GetPotentialReferencingDocumentsIn(di, document.FileName, SearchOption.TopDirectoryOnly)
        For Each file In fileList
            If IsCanceled Then
                Return
            End If
            Dim refDocument As IDocument
            ' Drawings already in the dictionary are reused rather than read again.
            If _documents.ContainsKey(file.FullName.ToLower) Then
                refDocument = _documents(file.FullName.ToLower)
            Else
                refDocument = _documentContextService.CreateDocumentReader(file.FullName).Read()
                _documents.Add(file.FullName.ToLower, refDocument)
            End If
            _documentContextService.CreateDocumentReader(file.FullName)
            UpdateDocument(refDocument)
            ' Drawings found this way are linked as SameLocation, not Rcfs.
            NotifyOnNext(New DocumentReferenceFeed(String.Format("Reading document ({0}) {1} -> {2}", document.Context.ContextType, document.FileName, refDocument.FileName), Me.GetType().Name, Interfaces.ObveVik.CopyMode.DocumentReferenceType.SameLocation, document, refDocument, False))
            ' Each found drawing's references are read whether or not `_readReferencedDocuments`
            ' is set; deeper recursion still depends on `_recurseReferencedDocuments`.
            TraverseReferencedDocuments(refDocument)
        Next
    End Sub

    ''' <summary>
    ''' Runs one non-recursive or recursive GetFiles per filter and concatenates the results in
    ''' filter order.
    ''' </summary>
    Private Function GetPotentialReferencingDocumentsIn(di As DirectoryInfo, documentFileName As String, searchOption As SearchOption) As List(Of FileInfo)
        Dim fi As New List(Of FileInfo)
        For Each filter As String In GetFilters()
            Dim searchPattern = String.Format("{0}{1}", Path.GetFileNameWithoutExtension(documentFileName), filter)
            fi.AddRange(di.GetFiles(searchPattern, searchOption))
        Next
        Return fi
    End Function

    ''' <summary>
    ''' By default returns only the drawing extension; overriding this widens the search in
    ''' FindDrawings.
    ''' </summary>
    Protected Overridable Function GetFilters() As String()
        Dim extensions As New List(Of String)
        extensions.Add(_documentContextService.GetFileExtension(DocumentType.Drawing))
        Return extensions.ToArray
    End Function

    Public Overrides Sub Cancel()
        MyBase.Cancel()
    End Sub
    ''' <summary>
    ''' The service reference is cleared after base disposal, so no traversal should run afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _documentContextService = Nothing
    End Sub
#End Region


End Class

''' <summary>
''' Describes one link in the document graph. The parent is Nothing for the root feed, and all
''' values are fixed at construction.
''' </summary>
Public Class DocumentReferenceFeed
  Inherits FeedBase


#Region "State"
    Private _parentDocument As IDocument
    Private _childDocument As IDocument
    Private _isSuppressed As Boolean
    ''' <summary>
    ''' DocumentReader sets Rcfs for component and reference links and SameLocation for drawings
    ''' found beside a document.
    ''' </summary>
    Private _referenceType As Interfaces.ObveVik.CopyMode.DocumentReferenceType
#End Region


#Region "Constructors"
    Public Sub New(message As String, source As Object, referenceType As Interfaces.ObveVik.CopyMode.DocumentReferenceType, parentDocument As IDocument, childDocument As IDocument, isSuppressed As Boolean)
        MyBase.New(message, source)
        _parentDocument = parentDocument
        _childDocument = childDocument
        _isSuppressed = isSuppressed
        _referenceType = referenceType
    End Sub
#End Region

#Region "Properties"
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

    Public ReadOnly Property ReferenceType As Interfaces.ObveVik.CopyMode.DocumentReferenceType
        Get
            Return _referenceType
        End Get
    End Property

#End Region

End Class
End Namespace
