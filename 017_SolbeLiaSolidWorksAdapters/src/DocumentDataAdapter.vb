' Answers document, feature and parameter requests by delegating them to cached DocumentHolder
' objects, keyed by upper-cased file name. Every lookup goes through GetDocumentHolder. Under a
' lock on the adapter, it returns the cached holder once its connection verifies, or asks the
' overridable CreateDocumentHolder for a new one and caches it. For feature and parameter calls,
' the holder resolves a FeatureHolder that does the actual work. Events from the holder dictionary
' are re-raised with the adapter as sender, and key or value changes surface as a "Documents"
' property change on the dispatcher thread. Reset and Dispose remove and dispose every cached
' holder, and after Dispose any lookup throws ObjectDisposedException.
Imports SolbeLia.Interfaces
Imports SolbeLia.SolidWorks.Services
Imports SolbeLia.Library.Diagnostics
Imports System.IO
Imports System.Threading
Imports SolbeLia.Exceptions
Imports System.Windows
Imports System.ComponentModel

''' <summary>
''' Inheriting DependencyObject supplies the Dispatcher that the PropertyChanged handler at the end
''' of the class uses to reach the thread that created the adapter.
''' </summary>
Public Class DocumentDataAdapter
  Inherits DependencyObject
  Implements IDisposable, IDocumentDataAdapter, INotifyPropertyChanged

  ''' <summary>
  ''' Counter shared by every instance: the constructor takes its current value and then increments
  ''' it, so the first adapter gets id 0 and the second gets 1.
  ''' </summary>
  Private Shared _nextId As Integer = 0
  Private _id As Integer
  Public Const SummaryInfoFeatureName As String = "SummaryInfo"
  Public Const CustomPropertyFeatureName As String = "CustomProperties"
  Public Const AttributeFeatureName As String = "Attributes"
  Public Const MaterialFeatureName As String = "ObveVikMaterialData"
  Private _selectionProvider As ISelectionProvider

  ''' <summary>
  ''' The constructor is Friend, so only code in this assembly can create instances or derive
  ''' classes that call it.
  ''' </summary>
  Friend Sub New()
    _id = _nextId
    _nextId += 1
  End Sub

  ''' <summary>
  ''' The provider is only stored and returned here; nothing in this class reads it.
  ''' </summary>
  Public Property SelectionProvider As ISelectionProvider Implements IDocumentDataAdapter.SelectionProvider
    Get
      Return _selectionProvider
    End Get
    Set(ByVal value As ISelectionProvider)
      _selectionProvider = value
    End Set
  End Property

  ''' <summary>
  ''' WithEvents binds the Handles clauses below to this dictionary. Add and Remove take the holder
  ''' itself, so the dictionary derives each key, and a lookup hits only when that key equals the
  ''' upper-cased file name that GetDocumentHolder builds.
  ''' </summary>
  Private WithEvents _documents As New DocumentHolderDictionary

  Public ReadOnly Property Documents As DocumentHolderDictionary
    Get
      Return _documents
    End Get
  End Property

  ''' <summary>
  ''' Base adapters report "None"; subclasses override this with their own context name.
  ''' </summary>
  Public Overridable ReadOnly Property ContextName As String Implements IDocumentDataAdapter.ContextName
    Get
      Return "None"
    End Get
  End Property

  ''' <summary>
  ''' Resolves the holder from the document's full path, which may create and cache one. It throws
  ''' DocumentMissingException when no holder can be produced, and otherwise returns the holder's
  ''' own result.
  ''' </summary>
  Public Function OpenConnection(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.OpenConnection
    StructuredTraceSource.Instance.Enter()
    ' The trace scope is left before the holder is called, so the holder's work falls outside this
    ' method's Enter/Leave pair.
    Dim holder As DocumentHolder = GetDocumentHolder(document.FullPath)
    If holder Is Nothing Then Throw New DocumentMissingException("Document holder for " & document.FileName & " not found")
    StructuredTraceSource.Instance.Leave()
    Return holder.OpenConnection
  End Function

  ''' <summary>
  ''' Same resolve-or-throw pattern as OpenConnection; the Boolean is whatever the holder's
  ''' CloseConnection reports.
  ''' </summary>
  Public Function CloseConnection(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CloseConnection
    StructuredTraceSource.Instance.Enter()
    Dim holder As DocumentHolder = GetDocumentHolder(document.FullPath)
    If holder Is Nothing Then Throw New DocumentMissingException("Document holder for " & document.FileName & " not found")
    StructuredTraceSource.Instance.Leave()
    Return holder.CloseConnection()
  End Function

  ''' <summary>
  ''' Same resolve-or-throw pattern; committing is entirely the holder's job.
  ''' </summary>
  Public Function CommitChanges(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CommitChanges
    StructuredTraceSource.Instance.Enter()
    Dim holder As DocumentHolder = GetDocumentHolder(document.FullPath)
    If holder Is Nothing Then Throw New DocumentMissingException("Document holder for " & document.FileName & " not found")
    StructuredTraceSource.Instance.Leave()
    Return holder.CommitChanges()
  End Function

  ''' <summary>
  ''' Same resolve-or-throw pattern; the configuration list comes straight from the holder.
  ''' </summary>
  Public Function GetConfigurations(ByVal document As IDocumentInfo) As ConfigurationInfoCollection Implements IDocumentDataAdapter.GetConfigurations
    StructuredTraceSource.Instance.Enter()
    Dim holder As DocumentHolder = GetDocumentHolder(document.FullPath)
    If holder Is Nothing Then Throw New DocumentMissingException("Document holder for " & document.FileName & " not found")
    StructuredTraceSource.Instance.Leave()
    Return holder.GetConfigurations()
  End Function

  ''' <summary>
  ''' Unlike the other document-level calls, a document with no holder yields an empty collection
  ''' instead of an exception, so callers can enumerate features of any document.
  ''' </summary>
  Public Function GetFeatures(ByVal document As IDocumentInfo) As FeatureInfoCollection Implements IDocumentDataAdapter.GetFeatures
    StructuredTraceSource.Instance.Enter()
    Dim holder As DocumentHolder = GetDocumentHolder(document.FullPath)
    If holder Is Nothing Then
      Return New FeatureInfoCollection
    Else
      StructuredTraceSource.Instance.Leave()
      Return holder.GetFeatures
    End If
  End Function

  ''' <summary>
  ''' Returns the child features of a feature by first finding its document's holder, then the
  ''' matching FeatureHolder.
  ''' </summary>
  Public Function GetFeatures(ByVal parentFeature As IFeatureInfo) As FeatureInfoCollection Implements IDocumentDataAdapter.GetFeatures
    StructuredTraceSource.Instance.Enter()
    If parentFeature Is Nothing Then Throw New ArgumentNullException("parentFeature")
    Dim holder As DocumentHolder = GetDocumentHolder(parentFeature.ParentDocument.FullPath)
    Dim feature As FeatureHolder
    ' The Select has only Case Else, so every feature type takes the same path.
    Select Case parentFeature.Type
      Case Else
        If holder Is Nothing Then Throw New DocumentMissingException("Document holder for " & parentFeature.ParentDocument.FileName & " not found")
        feature = holder.GetFeatureByFeatureInfo(parentFeature)
        If feature Is Nothing Then Throw New FeatureMissingException("Feature holder for " & parentFeature.Name & " not found")
        StructuredTraceSource.Instance.Leave()
        Return feature.GetFeatures
    End Select
  End Function

  ''' <summary>
  ''' Parameters are found through the feature's parent document holder and then its FeatureHolder.
  ''' A missing FeatureHolder raises FeatureMissingException.
  ''' </summary>
  Public Function GetParameters(ByVal feature As IFeatureInfo) As ParameterInfoCollection Implements IDocumentDataAdapter.GetParameters
    StructuredTraceSource.Instance.Enter()
    Select Case feature.Type
      Case Else
        Dim holder As DocumentHolder = GetDocumentHolder(feature.ParentDocument.FullPath)
        Dim owner As FeatureHolder = holder.GetFeatureByFeatureInfo(feature)
        If owner Is Nothing Then Throw New FeatureMissingException("Feature holder for " & feature.Name & " not found")
        StructuredTraceSource.Instance.Leave()
        Return owner.GetParameters
    End Select
  End Function

  ''' <summary>
  ''' Walks parameter to parent feature to parent document to find the owning FeatureHolder; either
  ''' level missing raises its own exception.
  ''' </summary>
  Public Function GetParameterValue(ByVal parameter As IParameterInfo, _
                                    ByVal configuration As IConfigurationInfo) As ParameterValue Implements IDocumentDataAdapter.GetParameterValue
    StructuredTraceSource.Instance.Enter()
    If parameter Is Nothing Then Throw New ArgumentException
    Dim holder As DocumentHolder
    ' Starts as ParameterValue.Empty so that a disposed FeatureHolder returns Empty instead of
    ' being queried.
    Dim retVal As ParameterValue = ParameterValue.Empty
    holder = Me.GetDocumentHolder(parameter.ParentFeature.ParentDocument.FullPath)
    If holder Is Nothing Then Throw New DocumentMissingException("Document holder for " & parameter.ParentFeature.ParentDocument.FileName & " not found")
    Dim owner As FeatureHolder = holder.GetFeatureByFeatureInfo(parameter.ParentFeature)
    If owner Is Nothing Then Throw New FeatureMissingException("Feature holder for " & parameter.ParentFeature.Name & " not found")
    If Not owner.IsDisposed Then retVal = owner.GetParameterValue(parameter, configuration)
    StructuredTraceSource.Instance.Leave()
    Return retVal
  End Function

  ''' <summary>
  ''' Resolves the owner just as GetParameterValue does. It returns False without writing when the
  ''' FeatureHolder is already disposed.
  ''' </summary>
  Public Function SetParameterValue(ByVal parameter As IParameterInfo, _
                                    ByVal configuration As IConfigurationInfo, _
                                    ByVal newValue As ParameterValue) As Boolean Implements IDocumentDataAdapter.SetParameterValue
    StructuredTraceSource.Instance.Enter()
    If parameter Is Nothing Then Throw New ArgumentException
    Dim holder As DocumentHolder = Me.GetDocumentHolder(parameter.ParentFeature.ParentDocument.FullPath)
    Dim retVal As Boolean = False
    If holder Is Nothing Then Throw New DocumentMissingException("Document holder for " & parameter.ParentFeature.ParentDocument.FileName & " not found")
    Dim owner As FeatureHolder = holder.GetFeatureByFeatureInfo(parameter.ParentFeature)
    If owner Is Nothing Then Throw New FeatureMissingException("Feature holder for " & parameter.ParentFeature.Name & " not found")
    If Not owner.IsDisposed Then retVal = owner.SetParameterValue(parameter, configuration, newValue)
    StructuredTraceSource.Instance.Leave()
    Return retVal
  End Function

  ''' <summary>
  ''' Returns the cached holder's Info when one exists or can be created. Otherwise it builds a
  ''' fresh DocumentInfo whose type comes from the extension alone.
  ''' </summary>
  Public Function GetDocumentInfo(ByVal documentName As String) As IDocumentInfo Implements IDocumentDataAdapter.GetDocumentInfo
    StructuredTraceSource.Instance.Enter()
    Dim document As DocumentHolder = GetDocumentHolder(documentName)
    If document Is Nothing Then
      Dim doctype As DocumentType = DocumentType.Unknown
      ' ToUpper makes the match case-insensitive: "bracket.sldasm" gives ".SLDASM" and so
      ' Assembly, while ".txt" or no extension leaves Unknown.
      Select Case Path.GetExtension(documentName).ToUpper
        Case ".SLDPRT" : doctype = DocumentType.Part
        Case ".SLDASM" : doctype = DocumentType.Assembly
        Case ".SLDDRW" : doctype = DocumentType.Drawing
      End Select
      StructuredTraceSource.Instance.Leave()
      ' This info is built on every call and not cached; its third argument is left empty.
      Return New DocumentInfo(documentName, doctype, String.Empty)
    Else
      StructuredTraceSource.Instance.Leave()
      Return document.Info
    End If
  End Function

  ''' <summary>
  ''' The holders of this adapter describe documents but are no document model, so the base
  ''' adapter returns Nothing. Subclasses that have one override this.
  ''' </summary>
  Public Overridable Function GetCadDocument(ByVal documentName As String) As IDocument Implements IDocumentDataAdapter.GetDocument
    Return Nothing
  End Function

  ''' <summary>
  ''' Asking can have a side effect: the lookup may create and cache a holder. After Dispose it
  ''' throws instead of returning False.
  ''' </summary>
  Public Function CanProvideDataFor(ByVal documentFileName As String) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
    Return Not GetDocumentHolder(documentFileName) Is Nothing
  End Function

  Public Function CanProvideDataFor(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
    Return Not GetDocumentHolder(document.FullPath) Is Nothing
  End Function

  ''' <summary>
  ''' A missing feature, a missing parent document, an unresolvable holder or an unknown feature all
  ''' give False rather than throwing.
  ''' </summary>
  Public Function CanProvideDataFor(ByVal feature As IFeatureInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
    If feature Is Nothing Then
      Return False
    Else
      If feature.ParentDocument Is Nothing Then Return False
      Dim holder As DocumentHolder = GetDocumentHolder(feature.ParentDocument.FullPath)
      If holder Is Nothing Then Return False
      Return Not holder.GetFeatureByFeatureInfo(feature) Is Nothing
    End If
  End Function

  ''' <summary>
  ''' True as soon as the parameter's parent feature resolves; the parameter itself is not looked
  ''' up.
  ''' </summary>
  Public Function CanProvideDataFor(ByVal parameter As IParameterInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
    Dim holder As DocumentHolder = GetDocumentHolder(parameter.ParentFeature.ParentDocument.FullPath)
    If holder Is Nothing Then Return False
    Dim feature As FeatureHolder
    feature = holder.GetFeatureByFeatureInfo(parameter.ParentFeature)
    Return Not feature Is Nothing
  End Function

  ''' <summary>
  ''' Base adapters know no references and return an empty array, never Nothing, so callers can
  ''' enumerate the result directly.
  ''' </summary>
  Public Overridable Function GetReferencingDocuments(ByVal document As IDocumentInfo) As IDocumentInfo() Implements IDocumentDataAdapter.GetReferencingDocuments
    Dim retVal As New List(Of IDocumentInfo)
    Return retVal.ToArray
  End Function

  ''' <summary>
  ''' Same empty-array default as GetReferencingDocuments, for subclasses to override.
  ''' </summary>
  Public Overridable Function GetReferencedDocuments(ByVal document As IDocumentInfo) As IDocumentInfo() Implements IDocumentDataAdapter.GetReferencedDocuments
    Dim retVal As New List(Of IDocumentInfo)
    Return retVal.ToArray
  End Function

  ''' <summary>
  ''' The base adapter gives no context for any file.
  ''' </summary>
  Public Overridable Function GetContextName(ByVal documentFileName As String) As String Implements IDocumentDataAdapter.GetContextName
    Return String.Empty
  End Function

  ''' <summary>
  ''' In the base class this always returns an empty array; overriding classes supply the candidate
  ''' files.
  ''' </summary>
  Protected Overridable Function GetPotentialReferencingDocuments(ByVal document As IDocumentInfo) As FileInfo()
    Dim retVal As New List(Of FileInfo)
    Dim folderName As String = Path.GetDirectoryName(document.FullPath)
    If Not String.IsNullOrEmpty(folderName) Then
      Dim folder As New DirectoryInfo(folderName)
    End If
    Return retVal.ToArray
  End Function

  ''' <summary>
  ''' Only the file name is used as the key. "C:\Parts\Bracket.sldprt" and "D:\Old\bracket.SLDPRT"
  ''' both become "BRACKET.SLDPRT" and share one holder, though creation still receives the full
  ''' name.
  ''' </summary>
  Protected Friend Function GetDocumentHolder(ByVal documentName As String) As DocumentHolder
    If _isDisposed Then Throw New ObjectDisposedException(Me.GetType.Name)
    Dim normalizedFileName As String = Path.GetFileName(documentName).ToUpper()
    Dim retVal As DocumentHolder = Nothing
    Try
      ' The lock covers the whole check-then-create sequence, so concurrent lookups of one file
      ' cannot each create and add a holder.
      Monitor.Enter(Me)
      If _documents.ContainsKey(normalizedFileName) Then
        retVal = _documents.Item(normalizedFileName)
        Try
          ' A holder whose connection cannot be renewed is dropped from the cache, and this
          ' lookup builds a new holder for that file below.
          retVal.VerifyConnectionStatus()
        Catch ex As Exception
          'Something changed and we could not renew the invalid connection
          _documents.Remove(retVal)
          ' Clearing the reference makes the block below create a replacement holder in the same
          ' call.
          retVal = Nothing
        End Try
      End If
      ' Reached on a cache miss or after a stale holder was dropped. If the factory returns
      ' Nothing, nothing is cached and the caller receives Nothing.
      If retVal Is Nothing Then
        retVal = CreateDocumentHolder(documentName)
        If Not retVal Is Nothing Then _documents.Add(retVal)
      End If
    Catch ex As Exception
      ' Exceptions pass out unchanged; the Finally still releases the lock.
      Throw
    Finally
      Monitor.Exit(Me)
    End Try
    Return retVal
  End Function

  ''' <summary>
  ''' Factory hook that receives the full document name. The base returns Nothing, so a plain
  ''' adapter resolves no document and subclasses must override this to serve any.
  ''' </summary>
  Protected Overridable Function CreateDocumentHolder(ByVal documentName As String) As DocumentHolder
    Return Nothing
  End Function

  ''' <summary>
  ''' Iterates over an array snapshot so removing entries does not alter the collection being
  ''' enumerated. Each holder is removed before it is disposed, and the adapter stays usable, with
  ''' later lookups building new holders.
  ''' </summary>
  Public Sub Reset()
    Dim keyvaluePairs() As KeyValuePair(Of String, DocumentHolder) = _documents.ToArray
    Dim item As KeyValuePair(Of String, DocumentHolder)
    For Each item In keyvaluePairs
      _documents.Remove(item.Value)
      item.Value.Dispose()
    Next
  End Sub

  '-----------------------------------------------------------------
  ' IDisposable Interface
  '-----------------------------------------------------------------
#Region "IDisposable Interface"

  ''' <summary>
  ''' Once set, GetDocumentHolder and therefore every lookup throws ObjectDisposedException.
  ''' </summary>
  Private _isDisposed As Boolean = False

  Protected ReadOnly Property IsDisposed As Boolean
    Get
      Return _isDisposed
    End Get
  End Property

  ''' <summary>
  ''' Holders are released only on the explicit path (disposing True); the flag is set either way,
  ''' and a repeated call skips the release.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me._isDisposed Then
      If disposing Then
        Dim keyvaluePairs() As KeyValuePair(Of String, DocumentHolder) = _documents.ToArray
        Dim item As KeyValuePair(Of String, DocumentHolder)
        For Each item In keyvaluePairs
          _documents.Remove(item.Value)
          item.Value.Dispose()
        Next
      End If
    End If
    Me._isDisposed = True
  End Sub

  ''' <summary>
  ''' Explicit disposal releases the holders, so finalization is suppressed.
  ''' </summary>
  Public Sub Dispose() Implements System.IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#Region "Dictionary Events"

  ''' <summary>
  ''' The handlers below re-raise dictionary events with the adapter as sender, so subscribers see
  ''' the adapter instead of its internal dictionary.
  ''' </summary>
  Public Event InvalidateDocument As EventHandler(Of InvalidateDocumentEventArgs) Implements IDocumentDataAdapter.InvalidateDocument

  ''' <summary>
  ''' Forwarded through OnDocumentDestroyed, which is Protected so subclasses can raise the same
  ''' event themselves.
  ''' </summary>
  Private Sub _documents_DocumentDestroyed(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs) Handles _documents.DocumentDestroyed
    OnDocumentDestroyed(e)
  End Sub

  Private Sub _documents_InvalidateDocument(ByVal sender As Object, ByVal e As InvalidateDocumentEventArgs) Handles _documents.InvalidateDocument
    OnInvalidateDocument(e)
  End Sub

  Protected Sub OnInvalidateDocument(ByVal e As InvalidateDocumentEventArgs)
    RaiseEvent InvalidateDocument(Me, e)
  End Sub

  Public Event DocumentNameChanged As EventHandler(Of DocumentNameChangedEventArgs) Implements IDocumentDataAdapter.DocumentNameChanged

  ''' <summary>
  ''' Renames reported by the dictionary reach subscribers unchanged except for the sender.
  ''' </summary>
  Private Sub _documents_DocumentNameChanged(ByVal sender As Object, ByVal e As DocumentNameChangedEventArgs) Handles _documents.DocumentNameChanged
    OnDocumentNameChanged(e)
  End Sub

  Protected Sub OnDocumentNameChanged(ByVal e As DocumentNameChangedEventArgs)
    RaiseEvent DocumentNameChanged(Me, e)
  End Sub

  Public Event DocumentDestroyed As EventHandler(Of DocumentDestroyedEventArgs) Implements IDocumentDataAdapter.DocumentDestroyed

  Protected Sub OnDocumentDestroyed(ByVal e As DocumentDestroyedEventArgs)
    RaiseEvent DocumentDestroyed(Me, e)
  End Sub

  Public Event EntityRenamed As EventHandler(Of EntityRenamedEventArgs) Implements IDocumentDataAdapter.EntityRenamed

  ''' <summary>
  ''' Entity renames inside cached documents are forwarded the same way.
  ''' </summary>
  Private Sub _documents_EntityRenamed(ByVal sender As Object, ByVal e As EntityRenamedEventArgs) Handles _documents.EntityRenamed
    OnEntityRenamed(e)
  End Sub

  Protected Sub OnEntityRenamed(ByVal e As EntityRenamedEventArgs)
    RaiseEvent EntityRenamed(Me, e)
  End Sub

#End Region

#Region "PropertyChanged Events"

  Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
  ''' <summary>
  ''' Only "Values" and "Keys" are translated, both into a single "Documents" change; other names
  ''' are ignored. Dispatcher.Invoke runs the raise synchronously on the adapter's dispatcher thread
  ''' and blocks the caller until handlers finish.
  ''' </summary>
  Private Sub _documents_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles _documents.PropertyChanged
    Select Case e.PropertyName
      Case "Values", "Keys" : Dispatcher.Invoke(New Action(AddressOf RaiseDocumentsChangedEvents))
    End Select
  End Sub

  ''' <summary>
  ''' Raised with the adapter as sender, so bindings to the Documents property refresh.
  ''' </summary>
  Private Sub RaiseDocumentsChangedEvents()
    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Documents"))
  End Sub

#End Region

End Class
