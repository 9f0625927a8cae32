' Wraps a CAD document so callers keep one stable object while the real document behind it can be
' replaced. Nearly every member first checks that the proxy is not disposed and then forwards to
' the wrapped document in _actualDocument. Events from the wrapped document are raised again with
' the proxy as sender. When the wrapped document changes context, the proxy takes the new
' document, disposes the old one and announces the change. When it closes, the proxy may rebind to
' an offline document at the same path. Equality and hashing use the cached full path, compared
' case-insensitively under the current culture, so identity survives these swaps.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces
Imports System.IO
Public Class DocumentProxy
    Implements IObservable(Of IDocumentUpdateFeed)
    Implements IDocument

    ''' <summary>
    ''' Cached copy of the path, so FullPath, Closed handling and equality still work when the
    ''' wrapped document is gone; refreshed only on NameChanged.
    ''' </summary>
    Private _fullPath As String
    ''' <summary>
    ''' The Closed handler casts this to IDocumentContextService to reach the offline context, so
    ''' the cast throws InvalidCastException if the context does not implement that interface.
    ''' </summary>
    Private _context As IDocumentContext
    ''' <summary>
    ''' WithEvents means each assignment moves the Handles subscriptions to the new document, and
    ''' setting Nothing detaches them; Nothing also makes IsDisposed return True.
    ''' </summary>
    Private WithEvents _actualDocument As IDocument

    Private _id As Integer?
    ''' <summary>
    ''' Captured once at construction and never refreshed, unlike _fullPath.
    ''' </summary>
    Private _originalFullPath As String

    ''' <summary>
    ''' actualDocument must not be Nothing, because both of its paths are read here.
    ''' </summary>
    Friend Sub New(context As IDocumentContext, actualDocument As IDocument)
        Me._context = context
        Me._actualDocument = actualDocument
        Me._fullPath = actualDocument.FullPath
        Me._originalFullPath = actualDocument.OriginalFullPath
    End Sub

    ''' <summary>
    ''' Shared by all proxies and read only by Id.
    ''' </summary>
    Private Shared _nextId As Integer = 0

#Region "IDocument Implementation"
    Public ReadOnly Property WrappedDocument As IDocument
        Get
            Return Me._actualDocument
        End Get
    End Property

    ''' <summary>
    ''' The id is assigned on first read, not at construction, so ids follow the order of first
    ''' access: the first proxy to read Id gets 0 and the next gets 1.
    ''' </summary>
    Public ReadOnly Property Id As Integer
        Get
            If Not Me._id.HasValue Then
                Me._id = DocumentProxy._nextId
                DocumentProxy._nextId += 1
            End If
            Return Me._id.Value
        End Get
    End Property

    Private Sub VerifyNotDisposed()
        If Me.IsDisposed Then
            ' Frame 0 is this method and frame 1 is its caller, so the message names the proxy
            ' member that was called, such as a property getter like get_FileName.
            Dim trace As New StackTrace
            Dim frame = trace.GetFrame(1)
            Dim message = String.Format(
                "Document {0} is disposed while calling {1}",
                Me._fullPath, frame.GetMethod().Name)

            Throw New ObjectDisposedException(message)
        End If
    End Sub

    Private Sub _actualDocument_Closed(sender As Object, e As EventArgs) Handles _actualDocument.Closed
        ' Uses the cached path because the wrapped document is being closed and may no longer
        ' report its path.
        Dim fullPath = Me._fullPath

        Dim fileDir As String = Path.GetDirectoryName(fullPath)
        ' A path with no directory part ends the handling here, and the proxy raises Closed only
        ' on this branch.
        If String.IsNullOrEmpty(fileDir) Then
            RaiseEvent Closed(Me, e)
            Return
        End If

        If Me._actualDocument Is Nothing Then Return
        ' If the wrapped document's own context still has a document at this path, the proxy keeps
        ' its current wrapped document and does nothing further.
        Dim document = Me._actualDocument.Context.GetDocument(fullPath)
        If document Is Nothing Then
            Dim offlineContext = DirectCast(Me._context, IDocumentContextService).GetContext(DocumentContextType.Offline)
            If offlineContext Is Nothing Then
                Throw New InvalidOperationException("OfflineContext == NULL")
            End If

            ' If the offline context has the file, the proxy rebinds to it and its handlers
            ' follow; otherwise the wrapped document is dropped, which makes IsDisposed True
            ' without raising Disposed.
            If offlineContext.DocumentExists(fullPath) Then
                document = offlineContext.GetDocument(fullPath)
                If document IsNot Nothing Then
                    Me._actualDocument = document
                End If
            Else
                Me._actualDocument = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' Listeners see Closing as soon as the wrapped document starts closing.
    ''' </summary>
    Private Sub _actualDocument_Closing(sender As Object, e As EventArgs) Handles _actualDocument.Closing
        RaiseEvent Closing(Me, e)
    End Sub

    Private Sub _actualDocument_ContextChanged(sender As Object, e As ContextChangedEventArgs) Handles _actualDocument.ContextChanged
        ' The old context type must be read before the swap, because afterwards _actualDocument
        ' refers to the new document.
        Dim oldContext = Me._actualDocument.Context.ContextType
        Dim oldDocument = Me._actualDocument
        ' The new document is assigned before the old one is disposed, so WithEvents has already
        ' detached from the old one and its Disposed event cannot reach _actualDocument_Disposed
        ' and dispose the proxy.
        Me._actualDocument = e.NewContextDocument
        oldDocument.Dispose()

        Dim newContext = Me._actualDocument.Context.ContextType

        ' Raised after the swap so that listeners reading Context, Configurations, Features or
        ' Parameters get the new document's values.
        Me.RaiseContextChangedEvents()
        Trace.WriteLine( _
          String.Format( _
            "Document {0} context changed {1} --> {2}", _
            Me.FileName, oldContext, newContext))
    End Sub
    ''' <summary>
    ''' Raises Invalidated first, then a property-change notice for each of the four
    ''' context-dependent properties, and ContextChanged last, carrying the new wrapped document
    ''' rather than the proxy.
    ''' </summary>
    Private Sub RaiseContextChangedEvents()
        RaiseEvent Invalidated(Me, EventArgs.Empty)
        Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Context)))
        Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Configurations)))
        Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Features)))
        Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Parameters)))

        RaiseEvent ContextChanged(Me, New ContextChangedEventArgs(Me._actualDocument))
    End Sub
    Public Sub EnforceContextChanged(newContextDocument As IDocument) Implements IDocument.EnforceContextChanged
        Me.VerifyNotDisposed()
        Me._actualDocument.EnforceContextChanged(newContextDocument)
    End Sub

    Public Function CreateNativeIdentifier(feature As IFeature) As String Implements IDocument.CreateNativeIdentifier
        Me.VerifyNotDisposed()
        Return Me._actualDocument.CreateNativeIdentifier(feature)
    End Function

    Public Function Activate() As Boolean Implements IDocument.Activate
        VerifyNotDisposed()
        Return Me._actualDocument.Activate()
    End Function

    Public Function Open() As IDocument Implements IDocument.Open
        VerifyNotDisposed()
        Return Me._actualDocument.Open()
    End Function

    Public Property ConfigurationSpecificity As ConfigurationSpecificity Implements IParameterSource.ConfigurationSpecificity
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.ConfigurationSpecificity
        End Get
        Set(value As ConfigurationSpecificity)
            VerifyNotDisposed()
            Me._actualDocument.ConfigurationSpecificity = value
        End Set
    End Property

    Public ReadOnly Property ActiveConfigurationName As String Implements IDocument.ActiveConfigurationName
        Get
            Me.VerifyNotDisposed()
            Return Me._actualDocument.ActiveConfigurationName
        End Get
    End Property

    Public Function Close() As IDocument Implements IDocument.Close
        VerifyNotDisposed()
        Return Me._actualDocument.Close()
    End Function

    Public ReadOnly Property SelectionManager As ISelectionManager Implements IDocument.SelectionManager
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.SelectionManager
        End Get
    End Property

    Public ReadOnly Property Context As IDocumentContext Implements IDocument.Context
        Get
            Me.VerifyNotDisposed()
            Return Me._actualDocument.Context
        End Get
    End Property

    Public ReadOnly Property FileExtension As String Implements IDocument.FileExtension
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.FileExtension
        End Get
    End Property

    Public ReadOnly Property FileName As String Implements IDocument.FileName
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.FileName
        End Get
    End Property

    ''' <summary>
    ''' Not checked for disposal, so the path stays readable after the wrapped document is gone.
    ''' </summary>
    Public ReadOnly Property FullPath As String Implements IDocument.FullPath
        Get
            Return Me._fullPath
        End Get
    End Property

    Public Function GetReferencedDocuments(documentType As DocumentType) As String() Implements IDocument.GetReferencedDocuments
        Me.VerifyNotDisposed()
        Return Me._actualDocument.GetReferencedDocuments(documentType)
    End Function

    Public ReadOnly Property IsActive As Boolean Implements IDocument.IsActive
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.IsActive
        End Get
    End Property

    Public Function ReplaceReferencedDocument(oldPath As String, newPath As String) As Boolean Implements IDocument.ReplaceReferencedDocument
        Me.VerifyNotDisposed()
        Return Me._actualDocument.ReplaceReferencedDocument(oldPath, newPath)
    End Function

    Public ReadOnly Property Type As DocumentType Implements IDocument.Type
        Get
            Me.VerifyNotDisposed()
            Return Me._actualDocument.Type
        End Get
    End Property

    ''' <summary>
    ''' The field is cleared first so that Dispose does not dispose the already-disposed document
    ''' again; Dispose then raises the proxy's own Disposed.
    ''' </summary>
    Private Sub _actualDocument_Disposed(sender As Object, e As EventArgs) Handles _actualDocument.Disposed
        Me._actualDocument = Nothing
        Me.Dispose()
    End Sub

    Private Sub _actualDocument_Invalidated(sender As Object, e As EventArgs) Handles _actualDocument.Invalidated
        RaiseEvent Invalidated(Me, e)
    End Sub

    Private Sub _actualDocument_NameChanged(sender As Object, e As EventArgs) Handles _actualDocument.NameChanged
        ' Resetting the hash changes GetHashCode after a rename, so a proxy already stored in a
        ' hashed collection under its old path will not be found there.
        Me._fullPath = Me._actualDocument.FullPath
        Me._hash = Nothing
        RaiseEvent NameChanged(Me, e)
    End Sub

    Public ReadOnly Property Parameter(parameterPath As String) As IParameter Implements IParameterSource.Parameter
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.Parameter(parameterPath)
        End Get
    End Property

    Public ReadOnly Property ParameterInfo(parameterPath As String) As IParameterInfo Implements IParameterSource.ParameterInfo
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.ParameterInfo(parameterPath)
        End Get
    End Property

    Public ReadOnly Property Parameter(parameterPath As String, configurationName As String) As IParameter Implements IParameterSource.Parameter
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.Parameter(parameterPath, configurationName)
        End Get
    End Property

    Public ReadOnly Property Configurations As IDictionary(Of String, IConfiguration) Implements IParameterSource.Configurations
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.Configurations
        End Get
    End Property

    Public ReadOnly Property Features As IDictionary(Of String, IFeature) Implements IParameterSource.Features
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.Features
        End Get
    End Property
    Public Sub Invalidate() Implements IParameterSource.Invalidate
        VerifyNotDisposed()
        Me._actualDocument.Invalidate()
    End Sub

    Public ReadOnly Property ActiveConfiguration As IConfiguration Implements IDocument.ActiveConfiguration
        Get
            VerifyNotDisposed()
            Return Me._actualDocument.ActiveConfiguration
        End Get
    End Property

    ''' <summary>
    ''' Not checked for disposal and keeps the value from construction.
    ''' </summary>
    Public ReadOnly Property OriginalFullPath As String Implements IDocument.OriginalFullPath
        Get
            Return Me._originalFullPath
        End Get
    End Property

    Public ReadOnly Property HasChanges As Boolean Implements IDocument.HasChanges
        Get
            Me.VerifyNotDisposed()
            Return Me._actualDocument.HasChanges
        End Get
    End Property

    Public Function Save() As Boolean Implements IDocument.Save
        Me.VerifyNotDisposed()
        Return Me._actualDocument.Save()
    End Function

    Public Function SaveAs(fileName As String) As Boolean Implements IDocument.SaveAs
        Me.VerifyNotDisposed()
        Return Me._actualDocument.SaveAs(fileName)
    End Function

    Public Function SaveAsCopy(fileName As String) As IDocument Implements IDocument.SaveAsCopy
        Me.VerifyNotDisposed()
        Return Me._actualDocument.SaveAsCopy(fileName)
    End Function

    Public Sub Rebuild(rebuildSubAssemblies As Boolean) Implements IDocument.Rebuild
        Me.VerifyNotDisposed()
        Me._actualDocument.Rebuild(rebuildSubAssemblies)
    End Sub

    Public Sub SetSaveFlag() Implements IDocument.SetSaveFlag
        Me.VerifyNotDisposed()
        Me._actualDocument.SetSaveFlag()
    End Sub

    Public Sub CloseConnection() Implements IDocument.CloseConnection
        Me.VerifyNotDisposed()
        Me._actualDocument.CloseConnection()
    End Sub

    Public Sub OpenConnection(allowReadOnly As Boolean) Implements IDocument.OpenConnection
        Me.VerifyNotDisposed()
        Me._actualDocument.OpenConnection(allowReadOnly)
    End Sub

    Public ReadOnly Property Parameters As IParameterDictionary Implements IParameterSource.Parameters
        Get
            Me.VerifyNotDisposed()
            Return Me._actualDocument.Parameters
        End Get
    End Property

    Public Sub Dispose() Implements IDocument.Dispose, IParameterSource.Dispose
        ' The field is cleared before the wrapped document is disposed, so its Disposed event is
        ' no longer handled here and cannot re-enter this method.
        If Me._actualDocument IsNot Nothing Then
            Dim document = Me._actualDocument
            Me._actualDocument = Nothing
            document.Dispose()
        End If

        Me._actualDocument = Nothing
        Me._context = Nothing

        ' Runs on every call, so a second Dispose raises Disposed again even though there is
        ' nothing left to release.
        Me.OnDisposed(EventArgs.Empty)
    End Sub

    Public ReadOnly Property IsDisposed As Boolean Implements IParameterSource.IsDisposed
        Get
            ' The proxy counts as disposed when it has no wrapped document or when the wrapped
            ' document reports itself disposed.
            If Me._actualDocument Is Nothing Then Return True
            Return Me._actualDocument.IsDisposed
        End Get
    End Property

    Public ReadOnly Property ConnectionIsOpen As Boolean Implements IDocument.ConnectionIsOpen
        Get
            Me.VerifyNotDisposed()
            Return Me._actualDocument.ConnectionIsOpen
        End Get
    End Property

    Public Sub CommitChanges() Implements IDocument.CommitChanges
        Me.VerifyNotDisposed()
        Me._actualDocument.CommitChanges()
    End Sub

    Public Sub RollbackChanges() Implements IDocument.RollbackChanges
        Me.VerifyNotDisposed()
        Me._actualDocument.RollbackChanges()
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Private Sub _actualDocument_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _actualDocument.PropertyChanged
        Me.OnPropertyChanged(e)
    End Sub

    Public Sub AddHandlers() Implements IDocument.AddHandlers
        Me.VerifyNotDisposed()
        Me._actualDocument.AddHandlers()
    End Sub

    Public ReadOnly Property HandlersAttached As Boolean Implements IDocument.HandlersAttached
        Get
            Me.VerifyNotDisposed()
            Return Me._actualDocument.HandlersAttached
        End Get
    End Property

    Public Sub RemoveHandlers() Implements IDocument.RemoveHandlers
        Me.VerifyNotDisposed()
        Me._actualDocument.RemoveHandlers()
    End Sub

    Public ReadOnly Property ReferencedDocuments As ReadOnlyDocumentCollection Implements IDocument.ReferencedDocuments
        Get
            Me.VerifyNotDisposed()
            Dim documents As New List(Of IDocument)
            Dim docs = Me._actualDocument.ReferencedDocuments
            ' Each reference is looked up again by full path through the context service, and
            ' whatever GetDocument returns for that path is added unchanged.
            For Each docRef In docs
                documents.Add(Me.Context.ContextService.GetDocument(docRef.FullPath))
            Next
            Return New ReadOnlyDocumentCollection(documents)
        End Get
    End Property

    Public Event Closing As EventHandler(Of EventArgs) Implements IDocument.Closing

    Public Event Closed As EventHandler(Of EventArgs) Implements IDocument.Closed

    Public Event Invalidated As EventHandler(Of EventArgs) Implements IDocumentWatcher.Invalidated, IParameterSource.Invalidated

    Public Event NameChanged As EventHandler(Of EventArgs) Implements INamedObject.NameChanged

    Public Event ContextChanged As EventHandler(Of ContextChangedEventArgs) Implements IDocument.ContextChanged

    Public Event Disposed As EventHandler Implements IDocument.Disposed, IParameterSource.Disposed

    Protected Overridable Sub OnDisposed(e As System.EventArgs)
        RaiseEvent Disposed(Me, e)
    End Sub

    ''' <summary>
    ''' Computed from the path at the first call and kept until the name changes.
    ''' </summary>
    Private _hash As Integer?
    Public Overrides Function GetHashCode() As Integer
        If Not Me._hash.HasValue Then
            ' Hashes the same path, with the same case rule, that Equals compares, so paths
            ' differing only in letter case give equal proxies and equal hashes.
            Me._hash = StringComparer.CurrentCultureIgnoreCase.GetHashCode(Me.FullPath)
        End If

        Return Me._hash.Value
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing Then Return False
        ' Accepts any IDocument, so a proxy compares equal to any document with the same path,
        ' including the raw document it wraps.
        If Not GetType(IDocument).IsAssignableFrom(obj.GetType) Then Return False
        Return [String].Equals(DirectCast(obj, IDocument).FullPath,
                Me.FullPath, StringComparison.CurrentCultureIgnoreCase)
    End Function


#End Region

#Region "ICancellable Impelementations"
    ''' <summary>
    ''' The ICancellable members skip the disposal check and cast the wrapped document, so they need
    ''' it to implement ICancellable and to be present.
    ''' </summary>
    Public Sub Cancel() Implements ICancellable.Cancel
        DirectCast(Me._actualDocument, ICancellable).Cancel()
    End Sub

    Public ReadOnly Property IsCancelled As Boolean Implements ICancellable.IsCancelled
        Get
            Return DirectCast(Me._actualDocument, ICancellable).IsCancelled
        End Get
    End Property

    Public ReadOnly Property IsWorking As Boolean Implements ICancellable.IsWorking
        Get
            Return DirectCast(Me._actualDocument, ICancellable).IsWorking
        End Get
    End Property
#End Region

#Region "IUpdatable Implementation"
    Public Sub BeginUpdate() Implements IUpdatable.BeginUpdate
        Me.VerifyNotDisposed()
        Me._actualDocument.BeginUpdate()
    End Sub
    Public Function Subscribe(observer As IObserver(Of IDocumentUpdateFeed)) As IDisposable Implements IObservable(Of IDocumentUpdateFeed).Subscribe
        ' The observer subscribes directly to the current wrapped document, so the subscription
        ' stays with that object and does not follow a context swap or an offline rebind.
        Return DirectCast(Me._actualDocument, IObservable(Of IDocumentUpdateFeed)).Subscribe(observer)
    End Function

#End Region

    Public Overrides Function ToString() As String
        ' No disposal check here, so after the wrapped document is cleared this call fails on
        ' Nothing.
        Return Me._actualDocument.ToString()
    End Function
End Class
