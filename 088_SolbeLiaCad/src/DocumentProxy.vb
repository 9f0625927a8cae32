' Wraps a CAD document in a stable object, so callers keep one reference while the underlying
' document is swapped between contexts, such as a file-system copy and a copy opened in the CAD
' session. Nearly every member first runs VerifyNotDisposed and then forwards to _actualDocument,
' so the proxy counts as disposed whenever that field is Nothing. Events from the wrapped document
' are handled through WithEvents and re-raised with the proxy as sender. Reassigning the field
' moves those handlers to the new document, which is why the code clears the field before
' disposing an old one. Open, the Closing handler and the ContextChanged handler replace the
' wrapped document, and each announces the swap through ContextChanged. Equality and hashing rest
' only on the cached full path, compared without regard to case.
Imports System.Threading
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.ObveVik.Activities.Api
Imports IDocument = SolbeLia.Interfaces.Cad.IDocument
Imports IConfiguration = SolbeLia.Interfaces.Cad.IConfiguration

Public Class DocumentProxy
    Inherits ObservableBase(Of IDocumentFeed)
    Implements IDocument

    ''' <summary>
    ''' Cached copy of the wrapped document's path. It lets FullPath, Equals, GetHashCode, the
    ''' disposal message and the Closing reload keep working after the wrapped document is gone. The
    ''' constructor sets it and only the NameChanged handler refreshes it.
    ''' </summary>
    Private _fullPath As String
    ''' <summary>
    ''' The context the proxy was created with. Only the Closing handler reads it, to reach the
    ''' file-system context. Dispose clears it, and after that Closing neither reloads the document
    ''' nor raises Closed.
    ''' </summary>
    Private _context As IDocumentContext
    ''' <summary>
    ''' The document every member forwards to. Because it is declared WithEvents, each assignment
    ''' detaches the Handles methods below from the old object and attaches them to the new one.
    ''' Assigning Nothing leaves the proxy deaf to the old document's events.
    ''' </summary>
    Private WithEvents _actualDocument As IDocument

    ''' <summary>
    ''' Shared by all proxies and advanced only by the Id getter. Numbers therefore follow the order
    ''' in which Ids are first read, not the order of construction.
    ''' </summary>
    Private Shared _nextId As Integer = 0
    ''' <summary>
    ''' Stays empty until Id is first read. From then on it keeps that number for the life of the
    ''' proxy, across every swap of the wrapped document.
    ''' </summary>
    Private _id As Integer?

    ''' <summary>
    ''' Only code in this assembly can create proxies. The path is taken from actualDocument at
    ''' once, so that argument must not be Nothing.
    ''' </summary>
    Friend Sub New(ByVal context As IDocumentContext, ByVal actualDocument As IDocument)
        _context = context
        _actualDocument = actualDocument
        _fullPath = actualDocument.FullPath
    End Sub

    ''' <summary>
    ''' Returns the current wrapped document without the disposal check. It gives Nothing once no
    ''' document is held, and it can be a different object after Open, Closing or a context change.
    ''' </summary>
    Public ReadOnly Property WrappedDocument As IDocument
        Get
            Return _actualDocument
        End Get
    End Property

    Public ReadOnly Property Id As Integer
        Get
            ' Example: if no proxy has had its Id read yet, the first one read gets 0 and the
            ' counter moves to 1. Reading the same proxy again returns 0 and leaves the counter
            ' alone.
            If (Not _id.HasValue) Then
                _id = _nextId
                _nextId = _nextId + 1
            End If

            Return _id.Value
        End Get
    End Property

    ''' <summary>
    ''' Guard at the top of almost every forwarding member. IsDisposed is True both after Dispose
    ''' and whenever _actualDocument is Nothing, so this also blocks calls while the proxy holds no
    ''' document.
    ''' </summary>
    Private Sub VerifyNotDisposed()
        If (Me.IsDisposed) Then
            ' Frame 0 is this method and frame 1 its caller, so the message names the member that
            ' was called. For a property this is the getter's runtime name, e.g. "Document
            ' C:\Parts\a.part is disposed while calling get_FileName".
            Dim method = (New StackTrace()).GetFrame(1)
            Throw New ObjectDisposedException($"Document {_fullPath} is disposed while calling {method.GetMethod().Name}")
        End If
    End Sub

    ''' <summary>
    ''' Re-raises the wrapped document's Closed with the proxy as sender. It fires only while that
    ''' document is attached, so a Closed raised after the Closing handler has detached it never
    ''' arrives here.
    ''' </summary>
    Private Sub _actualDocument_Closed(sender As Object, e As EventArgs) Handles _actualDocument.Closed
        RaiseEvent Closed(Me, e)
    End Sub

    ''' <summary>
    ''' Announces Closing, then drops and disposes the closing document. It then tries to fall back
    ''' to a file-system copy at the cached path, so the proxy can stay usable once the open
    ''' document is gone.
    ''' </summary>
    Private Sub _actualDocument_Closing(ByVal sender As Object, ByVal e As EventArgs) Handles _actualDocument.Closing
        RaiseEvent Closing(Me, e)
        ' The field must be cleared before Dispose. Otherwise a Disposed event from the wrapped
        ' document would run _actualDocument_Disposed and dispose the whole proxy.
        Dim doc As IDisposable = _actualDocument
        _actualDocument = Nothing
        'Tell the proxied document to begin disposal
        doc.Dispose()
        ' With no context (after Dispose) nothing is reloaded and Closed is not raised here. The
        ' proxy is left holding no document and reports IsDisposed.
        If _context IsNot Nothing Then
            Dim context = _context.ContextService.GetContext(DocumentContextType.FileSystem)

            If context IsNot Nothing Then
                ' Reloads only when a file still exists at the cached path. The reloaded document
                ' is read before it is attached, so ContextChanged listeners get a document that
                ' has already been read.
                If context.DocumentExists(_fullPath) Then
                    Dim actualDoc = context.GetDocument(_fullPath)

                    If actualDoc IsNot Nothing Then
                        actualDoc.Read(CancellationToken.None)
                        _actualDocument = actualDoc
                    End If

                    ' Also raised when GetDocument returned Nothing. The event then carries
                    ' Nothing and the proxy reports IsDisposed from here on.
                    RaiseEvent ContextChanged(Me, New ContextChangedEventArgs(_actualDocument))
                Else
                    ' With no file at the path, the proxy stays empty and later forwarding calls
                    ' throw ObjectDisposedException.
                    _actualDocument = Nothing
                End If
            End If

            ' The proxy raises Closed itself, after the swap, so subscribers receive it after
            ' ContextChanged.
            RaiseEvent Closed(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Handles a context switch announced by the wrapped document. The document carried in the
    ''' event args replaces the wrapped one, which moves the event hookups over, and the change is
    ''' then re-raised.
    ''' </summary>
    Private Sub _actualDocument_ContextChanged(sender As Object, e As ContextChangedEventArgs) Handles _actualDocument.ContextChanged
        ' Must be read before the swap below, because afterwards the field points at the new
        ' document.
        Dim oldContextType As DocumentContextType = _actualDocument.Context.ContextType

        Dim oldActual = _actualDocument
        _actualDocument = e.NewContextDocument

        'oldAtual may still be used outside this context (for instance use cases: having a getConfigurations() and calling this method,
        'while another thread the user can try opening and rebuilding
        'we don't dispose
        'but just sit on unused for gc
        Dim newContextType As DocumentContextType = _actualDocument.Context.ContextType

        ' Notifies bindings before logging, so listeners see the new document even if FileName in
        ' the trace below were to throw.
        RaiseContextChangedEvents()

        ' Example: a document moving from the file system to the session logs "Document a.part
        ' context changed FileSystem --> CadSession" under the category DocumentProxy.
        Trace.TraceInformation($"Document {FileName} context changed {oldContextType} --> {newContextType}", Me.GetType().Name)
    End Sub

    ''' <summary>
    ''' Every member that depends on which document is wrapped is reported as changed, so bound
    ''' views re-read Context, Configurations, Features and Parameters. ContextChanged is then
    ''' raised carrying the new wrapped document.
    ''' </summary>
    Private Sub RaiseContextChangedEvents()
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Context)))
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Configurations)))
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Features"))
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Parameters"))

        RaiseEvent ContextChanged(Me, New ContextChangedEventArgs(_actualDocument))
    End Sub

    ''' <summary>
    ''' Only forwards. The proxy swaps documents if and when the wrapped document raises
    ''' ContextChanged, which the handler above receives.
    ''' </summary>
    Public Sub EnforceContextChanged(newContextDocument As IDocument) Implements IDocument.EnforceContextChanged
        VerifyNotDisposed()
        _actualDocument.EnforceContextChanged(newContextDocument)
    End Sub

    Public Function CreateNativeIdentifier(feature As IFeature) As String Implements IDocument.CreateNativeIdentifier
        VerifyNotDisposed()
        Return _actualDocument.CreateNativeIdentifier(feature)
    End Function

    Public Function Activate() As Boolean Implements IDocument.Activate
        VerifyNotDisposed()
        Return _actualDocument.Activate()
    End Function

    ''' <summary>
    ''' Ensures the document is open in the CAD session. A document already in the session is just
    ''' activated. Otherwise the current document is closed and disposed, the same path is opened
    ''' and read in the session, and the result becomes the wrapped document.
    ''' </summary>
    Public Sub Open(Optional discardDocumentNotifications As Boolean = False) Implements IDocument.Open
        VerifyNotDisposed()
        ' The session context is looked up through the wrapped document's own context service, not
        ' through _context, so this needs a live wrapped document.
        Dim context = Me.Context.ContextService.GetContext(DocumentContextType.CadSession)

        If context Is Nothing Then Throw New InvalidOperationException("Document proxy cannot open document: cad session is not registered.")
        If _actualDocument Is Nothing Then Throw New InvalidOperationException("Document proxy cannot open document: actual document==Null")

        If (_actualDocument.Context.ContextType = DocumentContextType.CadSession) Then
            _actualDocument.Activate()
        Else

            ' Cleared before disposal so the old document's Disposed event cannot reach
            ' _actualDocument_Disposed and dispose the proxy.
            Dim doc = _actualDocument
            _actualDocument = Nothing

            ' The connection is closed before the document is disposed, and the path for reopening
            ' is taken from this same instance.
            doc.CloseConnection()
            doc.Dispose()

            Dim activeCadDoc As IDocument
            ' If OpenDocument or Read throws, _actualDocument stays Nothing. The proxy then
            ' reports IsDisposed and later calls throw ObjectDisposedException.
            Try
                ' Notifications are suppressed while the session opens and reads the file. The
                ' Finally block resumes them on success and on failure, passing on the caller's
                ' discard flag.
                context.SuppressNotifications()
                activeCadDoc = context.OpenDocument(doc.FullPath)
                ' The object returned by Read, not activeCadDoc, is what gets wrapped.
                _actualDocument = activeCadDoc.Read(CancellationToken.None)
            Finally
                context.ResumeNotifications(discardDocumentNotifications)
            End Try

            ' Only the reopen path raises ContextChanged. Activating a document that is already in
            ' the session does not.
            RaiseEvent ContextChanged(Me, New ContextChangedEventArgs(_actualDocument))
        End If
    End Sub

    ''' <summary>
    ''' The wrapped document is an IDocument, and so an IParameterSource.
    ''' </summary>
    Public Property ConfigurationSpecificity As ConfigurationSpecificity Implements IParameterSource.ConfigurationSpecificity
        Get
            VerifyNotDisposed()
            Return _actualDocument.ConfigurationSpecificity
        End Get
        Set(value As ConfigurationSpecificity)
            VerifyNotDisposed()
            ' The getter reads through IDocument, but the setter goes through IParameterSource
            ' because that is the interface this property implements.
            CType(_actualDocument, IParameterSource).ConfigurationSpecificity = value
        End Set
    End Property

    Public ReadOnly Property ActiveConfigurationName As String Implements IDocument.ActiveConfigurationName
        Get
            VerifyNotDisposed()
            Return _actualDocument.ActiveConfigurationName
        End Get
    End Property

    ''' <summary>
    ''' Only forwards. If the wrapped document then raises Closing, the handler above may swap in a
    ''' file-system copy, so the proxy can outlive this call.
    ''' </summary>
    Public Sub Close() Implements IDocument.Close
        VerifyNotDisposed()
        _actualDocument.Close()
    End Sub

    Public Sub SelectById(selectionId As String, selectionTypeName As String) Implements IDocument.SelectById
        VerifyNotDisposed()
        _actualDocument.SelectById(selectionId, selectionTypeName)
    End Sub

    ''' <summary>
    ''' Taken from the wrapped document each time, so it changes with every swap.
    ''' RaiseContextChangedEvents announces it under this name.
    ''' </summary>
    Public ReadOnly Property Context As IDocumentContext Implements IDocument.Context
        Get
            VerifyNotDisposed()
            Return _actualDocument.Context
        End Get
    End Property

    Public ReadOnly Property ActiveSheet As IFeature Implements IDocument.ActiveSheet
        Get
            VerifyNotDisposed()
            Return _actualDocument.ActiveSheet
        End Get
    End Property

    Public ReadOnly Property FileExtension As String Implements IDocument.FileExtension
        Get
            VerifyNotDisposed()
            Return _actualDocument.FileExtension
        End Get
    End Property

    Public ReadOnly Property FileName As String Implements IDocument.FileName
        Get
            VerifyNotDisposed()
            Return _actualDocument.FileName
        End Get
    End Property

    ''' <summary>
    ''' No disposal check: the cached path is returned, so FullPath, Equals and GetHashCode keep
    ''' working on a disposed proxy.
    ''' </summary>
    Public ReadOnly Property FullPath As String Implements IDocument.FullPath
        Get
            Return _fullPath
        End Get
    End Property

    Public ReadOnly Property OriginalFullPath As String Implements IDocument.OriginalFullPath
        Get
            VerifyNotDisposed()
            Return _actualDocument.OriginalFullPath
        End Get
    End Property

    Public Overridable ReadOnly Property HasOwnWindow As Boolean Implements IDocument.HasOwnWindow
        Get
            VerifyNotDisposed()
            Return _actualDocument.HasOwnWindow
        End Get
    End Property

    Public ReadOnly Property IsActive As Boolean Implements IDocument.IsActive
        Get
            VerifyNotDisposed()
            Return _actualDocument.IsActive
        End Get
    End Property

    Public Overridable ReadOnly Property IsViewOnly As Boolean Implements IDocument.IsViewOnly
        Get
            VerifyNotDisposed()
            Return _actualDocument.IsViewOnly
        End Get
    End Property

    Public Function ReplaceReferencedDocument(oldPath As String, newPath As String) As Boolean Implements IDocument.ReplaceReferencedDocument
        VerifyNotDisposed()
        Return _actualDocument.ReplaceReferencedDocument(oldPath, newPath)
    End Function

    Public Sub ReplaceVirtualComponentReferences(fileNames As Dictionary(Of String, String)) Implements IDocument.ReplaceVirtualComponentReferences
        VerifyNotDisposed()
        _actualDocument.ReplaceVirtualComponentReferences(fileNames)
    End Sub

    Public ReadOnly Property [Type] As DocumentType Implements IDocument.[Type]
        Get
            VerifyNotDisposed()
            Return _actualDocument.Type
        End Get
    End Property

    ''' <summary>
    ''' When the wrapped document disposes itself, the proxy follows. Clearing the field first
    ''' detaches the handlers and makes Dispose skip disposing that document a second time.
    ''' </summary>
    Private Sub _actualDocument_Disposed(sender As Object, e As EventArgs) Handles _actualDocument.Disposed
        _actualDocument = Nothing
        Dispose()
    End Sub

    ''' <summary>
    ''' The path is refreshed from the renamed document and the cached hash is cleared. GetHashCode
    ''' then recomputes from the new path, so the proxy's hash changes on rename.
    ''' </summary>
    Private Sub _actualDocument_NameChanged(sender As Object, e As EventArgs) Handles _actualDocument.NameChanged
        _fullPath = _actualDocument.FullPath
        _hash = Nothing

        ' Re-raised with the original event args but the proxy as sender, after the cached path is
        ' updated, so handlers reading FullPath see the new name.
        RaiseEvent NameChanged(Me, e)
    End Sub

    Public Overridable ReadOnly Property HasUnsavedChanges As Boolean Implements IDocument.HasUnsavedChanges
        Get
            VerifyNotDisposed()
            Return _actualDocument.HasUnsavedChanges
        End Get
    End Property

    ''' <summary>
    ''' This overload passes no configuration name, leaving the choice of configuration to the
    ''' wrapped document. The overload below takes one explicitly.
    ''' </summary>
    Public ReadOnly Property Parameter(parameterPath As String) As IParameter Implements IParameterSource.Parameter
        Get
            VerifyNotDisposed()
            Return _actualDocument.Parameter(parameterPath)
        End Get
    End Property

    Public ReadOnly Property ParameterInfo(parameterPath As String) As IParameterInfo Implements IParameterSource.ParameterInfo
        Get
            VerifyNotDisposed()
            Return _actualDocument.ParameterInfo(parameterPath)
        End Get
    End Property

    Public ReadOnly Property Parameter(parameterPath As String, configurationName As String) As IParameter Implements IParameterSource.Parameter
        Get
            VerifyNotDisposed()
            Return _actualDocument.Parameter(parameterPath, configurationName)
        End Get
    End Property

    ''' <summary>
    ''' The returned dictionary belongs to the document wrapped at call time. After a context swap,
    ''' PropertyChanged for Configurations (and for Features and Parameters) signals that it should
    ''' be fetched again.
    ''' </summary>
    Public ReadOnly Property Configurations As System.Collections.Generic.IDictionary(Of String, IConfiguration) Implements IDocument.Configurations
        Get
            VerifyNotDisposed()
            Return _actualDocument.Configurations
        End Get
    End Property

    Public ReadOnly Property Features As System.Collections.Generic.IDictionary(Of String, IFeature) Implements IDocument.Features
        Get
            VerifyNotDisposed()
            Return _actualDocument.Features
        End Get
    End Property

    Public ReadOnly Property ActiveConfiguration As IConfiguration Implements IDocument.ActiveConfiguration
        Get
            VerifyNotDisposed()
            Return _actualDocument.ActiveConfiguration
        End Get
    End Property

    Public Function Save() As Boolean Implements IDocument.Save
        VerifyNotDisposed()
        Return _actualDocument.Save()
    End Function

    Public Function SaveAs(fileName As String) As Boolean Implements IDocument.SaveAs
        VerifyNotDisposed()
        Return _actualDocument.SaveAs(fileName)
    End Function

    ''' <summary>
    ''' The copy is returned exactly as the wrapped document gives it; it is not wrapped in a new
    ''' proxy.
    ''' </summary>
    Public Function SaveAsCopy(fileName As String) As IDocument Implements IDocument.SaveAsCopy
        VerifyNotDisposed()
        Return _actualDocument.SaveAsCopy(fileName)
    End Function

    Public Function Export(fileName As String, Optional activeSheetOnly As Boolean = False, Optional dxfVersion As DxfVersion? = Nothing, Optional useMapFile As Boolean = False, Optional mapFileName As String = Nothing, Optional scaleOutput1to1 As Boolean = False) As Boolean Implements IDocument.Export
        VerifyNotDisposed()
        Return _actualDocument.Export(fileName, activeSheetOnly, dxfVersion, useMapFile, mapFileName, scaleOutput1to1)
    End Function

    Public Function ExportPdf(fileName As String, activeSheetOnly As Boolean, includeSheets As String, excludeSheets As String, excludeEmptySheets As Boolean) As Boolean Implements IDocument.ExportPdf
        VerifyNotDisposed()
        Return _actualDocument.ExportPdf(fileName, activeSheetOnly, includeSheets, excludeSheets, excludeEmptySheets)
    End Function

    Public Sub Rebuild(rebuildSubAssemblies As Boolean) Implements IDocument.Rebuild
        VerifyNotDisposed()
        _actualDocument.Rebuild(rebuildSubAssemblies)
    End Sub

    Public Sub SetSaveFlag() Implements IDocument.SetSaveFlag
        VerifyNotDisposed()
        _actualDocument.SetSaveFlag()
    End Sub

    ''' <summary>
    ''' Open calls CloseConnection on the old document itself before disposing it. This public pair
    ''' only forwards to whichever document is wrapped now.
    ''' </summary>
    Public Sub CloseConnection() Implements IDocument.CloseConnection
        VerifyNotDisposed()
        _actualDocument.CloseConnection()
    End Sub

    Public Sub OpenConnection(allowReadOnly As Boolean) Implements IDocument.OpenConnection
        VerifyNotDisposed()
        _actualDocument.OpenConnection(allowReadOnly)
    End Sub

    Public Overloads ReadOnly Property Parameters() As IParameterDictionary Implements IDocument.Parameters
        Get
            VerifyNotDisposed()
            Return _actualDocument.Parameters
        End Get
    End Property

    ''' <summary>
    ''' Runs base disposal first. It then detaches and disposes the wrapped document if one is still
    ''' held, clears the context and raises Disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        If _actualDocument IsNot Nothing Then
            Dim disposedDoc As IDisposable = _actualDocument

            ' Detaching before Dispose stops the wrapped document's Disposed event from
            ' re-entering _actualDocument_Disposed and calling this method again.
            _actualDocument = Nothing
            disposedDoc.Dispose()
        End If

        _actualDocument = Nothing
        _context = Nothing
        ' Raised on every call, including the one coming from _actualDocument_Disposed, where the
        ' wrapped document had already been cleared.
        OnDisposed(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Has no guard, because VerifyNotDisposed depends on it. It is True when no document is held
    ''' and otherwise reports the wrapped document's own state, so a wrapped document disposed
    ''' without raising Disposed still makes the proxy count as disposed.
    ''' </summary>
    Public ReadOnly Property IsDisposed As Boolean Implements IDocument.IsDisposed
        Get
            If _actualDocument Is Nothing Then
                Return True
            Else
                Return _actualDocument.IsDisposed
            End If
        End Get
    End Property

    Public ReadOnly Property ConnectionIsOpen As Boolean Implements IDocument.ConnectionIsOpen
        Get
            VerifyNotDisposed()
            Return _actualDocument.ConnectionIsOpen
        End Get
    End Property

    Public Function GetFeaturesByType(type As FeatureType) As System.Collections.Generic.IEnumerable(Of IFeature) Implements IDocument.GetFeaturesByType
        VerifyNotDisposed()
        If _actualDocument Is Nothing Then
            Return New List(Of IFeature)
        End If

        Return _actualDocument.GetFeaturesByType(type)
    End Function

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements IDocument.PropertyChanged

    ''' <summary>
    ''' Both the proxy's own context notices and the wrapped document's property changes pass
    ''' through this overridable hook, always with the proxy as sender.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    ''' <summary>
    ''' Passes the wrapped document's event args through unchanged, so the property name is the one
    ''' the wrapped document reported.
    ''' </summary>
    Private Sub _actualDocument_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _actualDocument.PropertyChanged
        OnPropertyChanged(e)
    End Sub

    ''' <summary>
    ''' Subscribers attach to these proxy events rather than to the wrapped document, so their
    ''' subscriptions survive every swap of the underlying document.
    ''' </summary>
    Public Event Closing As EventHandler(Of EventArgs) Implements IDocument.Closing
    Public Event Closed As EventHandler(Of EventArgs) Implements IDocument.Closed
    Public Event NameChanged As EventHandler(Of EventArgs) Implements IDocument.NameChanged
    Public Event ContextChanged As EventHandler(Of ContextChangedEventArgs) Implements IDocument.ContextChanged
    Public Event Disposed As EventHandler Implements IDocument.Disposed

    Protected Overridable Sub OnDisposed(e As EventArgs)
        RaiseEvent Disposed(Me, e)
    End Sub

    ''' <summary>
    ''' The hash is computed from FullPath, ignoring case, on the first call and reused until the name changes.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        If _hash Is Nothing Then
            ' Example: "C:\Parts\A.part" and "c:\parts\a.PART" give the same hash under the
            ' current culture. This matches Equals below, which compares the same way.
            _hash = StringComparer.CurrentCultureIgnoreCase.GetHashCode(FullPath)
        End If

        Return _hash.Value
    End Function

    ''' <summary>
    ''' Stays empty until GetHashCode runs, and the NameChanged handler clears it again.
    ''' </summary>
    Private _hash As Integer?

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Accepts any IDocument, not only proxies, so a proxy equals its own wrapped document and
        ' any other proxy with the same path. Nothing or a non-document object gives False.
        If (Not obj Is Nothing) AndAlso GetType(IDocument).IsAssignableFrom(obj.GetType()) Then
            Return String.Equals(CType(obj, IDocument).FullPath,
                                 FullPath, System.StringComparison.CurrentCultureIgnoreCase)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Delegates to the wrapped document's text without the disposal check, so a document must be
    ''' held.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _actualDocument.ToString
    End Function

    Public Function GetReferencedDocuments() As String() Implements IDocument.GetReferencedDocuments
        VerifyNotDisposed()
        Return _actualDocument.GetReferencedDocuments()
    End Function

    Public Function CreateSelectionManager(selectionFilter As SelectionType) As ISelectionManager Implements IDocument.CreateSelectionManager
        VerifyNotDisposed()
        Return _actualDocument.CreateSelectionManager(selectionFilter)
    End Function

    Public ReadOnly Property IsSheetMetal As Boolean Implements IDocument.IsSheetMetal
        Get
            VerifyNotDisposed()
            Return _actualDocument.IsSheetMetal
        End Get
    End Property

    Public ReadOnly Property IsWeldment As Boolean Implements IDocument.IsWeldment
        Get
            VerifyNotDisposed()
            Return _actualDocument.IsWeldment
        End Get
    End Property

    Public ReadOnly Property PropertyLinks As System.Collections.Generic.IEnumerable(Of IPropertyLink) Implements IDocument.PropertyLinks
        Get
            VerifyNotDisposed()
            Return _actualDocument.PropertyLinks
        End Get
    End Property

    Public ReadOnly Property PLMId As String Implements IDocument.PLMId
        Get
            VerifyNotDisposed()
            Return _actualDocument.PLMId
        End Get
    End Property

    Public Function ReplaceComponents(fileName As String, configurationName As String, replaceAllInstances As Boolean, reAttachMates As Boolean) As Boolean Implements IDocument.ReplaceComponents
        VerifyNotDisposed()
        Return _actualDocument.ReplaceComponents(fileName, configurationName, replaceAllInstances, reAttachMates)
    End Function

    ''' <summary>
    ''' The three view calls do nothing when no document is held, where most other members would
    ''' throw.
    ''' </summary>
    Public Sub ShowDefaultView(orientation As DefaultView) Implements IDocument.ShowDefaultView
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then _actualDocument.ShowDefaultView(orientation)
    End Sub

    Public Sub ShowNamedView(viewName As String) Implements IDocument.ShowNamedView
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then _actualDocument.ShowNamedView(viewName)
    End Sub

    Public Sub ZoomToFit() Implements IDocument.ZoomToFit
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then _actualDocument.ZoomToFit()
    End Sub

    ''' <summary>
    ''' The preference number, value and option are forwarded unchanged, and their meaning is up to
    ''' the wrapped document. With no document held, this and the accessors below throw
    ''' NotImplementedException naming the method, found by reflection at run time.
    ''' </summary>
    Public Function SetUserPreferenceBoolean(userPref As Integer, value As Boolean, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceBoolean
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.SetUserPreferenceBoolean(userPref, value, opt)
        Else
            ' Example message: "DocumentProxy actual document is null. Cannot implement
            ' SetUserPreferenceBoolean."
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUserPreferenceBoolean(userPref As Integer, opt As Integer) As Boolean Implements IDocument.GetUserPreferenceBoolean
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUserPreferenceBoolean(userPref, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUserPreferenceDouble(userPref As Integer, opt As Integer) As Double Implements IDocument.GetUserPreferenceDouble
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUserPreferenceDouble(userPref, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUserPreferenceInteger(userPref As Integer, opt As Integer) As Integer Implements IDocument.GetUserPreferenceInteger
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUserPreferenceInteger(userPref, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUserPreferenceString(userPref As Integer, opt As Integer) As String Implements IDocument.GetUserPreferenceString
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUserPreferenceString(userPref, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUserPreferenceTextFormat(userPref As Integer, opt As Integer) As TextFormat Implements IDocument.GetUserPreferenceTextFormat
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUserPreferenceTextFormat(userPref, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function SetUserPreferenceDouble(userPref As Integer, value As Double, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceDouble
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.SetUserPreferenceDouble(userPref, value, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function SetUserPreferenceInteger(userPref As Integer, value As Integer, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceInteger
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.SetUserPreferenceInteger(userPref, value, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function SetUserPreferenceString(userPref As Integer, value As String, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceString
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.SetUserPreferenceString(userPref, value, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function SetUserPreferenceTextFormat(userPref As Integer, value As TextFormat, opt As Integer) As Boolean Implements IDocument.SetUserPreferenceTextFormat
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.SetUserPreferenceTextFormat(userPref, value, opt)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    ''' <summary>
    ''' Units are read from the wrapped document's current settings on each call, so they can differ
    ''' before and after a context swap. The same NotImplementedException rule applies.
    ''' </summary>
    Public Function GetUnitLinear() As LengthUnit Implements IDocument.GetUnitLinear
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUnitLinear()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUnitMassPropMass() As MassUnit Implements IDocument.GetUnitMassPropMass
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUnitMassPropMass()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUnitMassPropMassLength() As LengthUnit Implements IDocument.GetUnitMassPropMassLength
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUnitMassPropMassLength()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetUnitMassPropMassVolume() As VolumeUnit Implements IDocument.GetUnitMassPropMassVolume
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetUnitMassPropMassVolume()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function GetNamedViewNames() As System.Collections.Generic.IEnumerable(Of String) Implements IDocument.GetNamedViewNames
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetNamedViewNames()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    ''' <summary>
    ''' The enumerator is created by the document wrapped at call time, and a later swap does not
    ''' redirect it to the new document.
    ''' </summary>
    Public Function CreateTableAnnotationEnumerator(annotationType As TableAnnotationType) As IEnumerator(Of ITableAnnotation) Implements IDocument.CreateTableAnnotationEnumerator
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.CreateTableAnnotationEnumerator(annotationType)
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Sub ResolveLightweightComponents() Implements IDocument.ResolveLightweightComponents
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            _actualDocument.ResolveLightweightComponents()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Sub

    Public Function GetIsVirtual() As Boolean Implements IDocument.GetIsVirtual
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetIsVirtual()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    ''' <summary>
    ''' Returns the wrapped document's integer unchanged. For a missing document this group throws
    ''' InvalidOperationException, unlike the preference accessors above.
    ''' </summary>
    Public Function DisableGraphicsUpdate() As Integer Implements IDocument.DisableGraphicsUpdate
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to disable graphics update: document is not initialized.")
        Return _actualDocument.DisableGraphicsUpdate()
    End Function

    Public Function EnableGraphicsUpdate() As Integer Implements IDocument.EnableGraphicsUpdate
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to enable graphics update: document is not initialized.")
        Return _actualDocument.EnableGraphicsUpdate()
    End Function

    Public Overridable Sub ActivateSheet(sheetName As String) Implements IDocument.ActivateSheet
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to enable activate sheet: document is not initialized.")

        _actualDocument.ActivateSheet(sheetName)
    End Sub

    ''' <summary>
    ''' Page setup and printing act on the wrapped document at call time. A swap between the two
    ''' calls would print with a document that never received this setup.
    ''' </summary>
    Public Sub SetPageSetup(pageSettings As System.Drawing.Printing.PageSettings, scaleToFit As Boolean, drawingColor As DrawingColor) Implements IDocument.SetPageSetup
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to enable graphics update: document is not initialized.")

        _actualDocument.SetPageSetup(pageSettings, scaleToFit, drawingColor)
    End Sub

    Public Sub PrintCurrentPage(printerSettings As System.Drawing.Printing.PrinterSettings) Implements IDocument.PrintCurrentPage
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to print current page: document is not initialized.")

        _actualDocument.PrintCurrentPage(printerSettings)
    End Sub

    ''' <summary>
    ''' Member name kept exactly as declared on IDocument, since the Implements clause must match
    ''' it.
    ''' </summary>
    Public Function GetRerefencedDoucumentInfos() As System.Collections.Generic.IEnumerable(Of DocumentReferenceInfo) Implements IDocument.GetRerefencedDoucumentInfos
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to get references: document is not initialized.")

        Return _actualDocument.GetRerefencedDoucumentInfos()
    End Function

    Public Function GetMassProperties(configurationName As String) As IMassProperties Implements IDocument.GetMassProperties
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to get mass properties: document is not initialized.")

        Return _actualDocument.GetMassProperties(configurationName)
    End Function

    Public Function GetLayerNames() As System.Collections.Generic.IEnumerable(Of String) Implements IDocument.GetLayerNames
        VerifyNotDisposed()
        If _actualDocument IsNot Nothing Then
            Return _actualDocument.GetLayerNames()
        Else
            Throw New NotImplementedException($"{Me.GetType().Name} actual document is null. Cannot implement {System.Reflection.MethodBase.GetCurrentMethod().Name}.")
        End If
    End Function

    Public Function ReadRevisions() As IEnumerable(Of RevisionInfo) Implements IDocument.ReadRevisions
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to read revisions: document is not initialized.")
        Return _actualDocument.ReadRevisions()
    End Function

    Public Function SavePreviewBitmap(targetPath As String) As Boolean Implements IDocument.SavePreviewBitmap
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to save preview bitmap: document is not initialized.")
        Return _actualDocument.SavePreviewBitmap(targetPath)
    End Function

    ''' <summary>
    ''' The bytes come straight from the wrapped document, and their format is whatever it produces.
    ''' </summary>
    Public Function GetPreviewBitmapBytes() As Byte() Implements IDocument.GetPreviewBitmapBytes
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed to get preview bitmap: document is not initialized.")
        Return _actualDocument.GetPreviewBitmapBytes()
    End Function

    ''' <summary>
    ''' The returned FileInfo points at a file the wrapped document wrote. Nothing here deletes it.
    ''' </summary>
    Public Function SaveCutListItemAsTempFile(cutListItemName As String) As IO.FileInfo Implements IDocument.SaveCutListItemAsTempFile
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed save cut list item as temp file: document is not initialized.")
        Return _actualDocument.SaveCutListItemAsTempFile(cutListItemName)
    End Function

    ''' <summary>
    ''' Forwards only, so the refresh applies to the document wrapped now.
    ''' </summary>
    Public Sub UpdateActiveConfiguration() Implements IDocument.UpdateActiveConfiguration
        VerifyNotDisposed()
        If (_actualDocument Is Nothing) Then Throw New InvalidOperationException("Failed save cut list item as temp file: document is not initialized.")
        _actualDocument.UpdateActiveConfiguration()
    End Sub

    ''' <summary>
    ''' Returns the proxy, not what the wrapped document's Read returns, so callers stay on the
    ''' proxy. Compare Open, which wraps the object Read returns.
    ''' </summary>
    Public Function Read(cancellationToken As CancellationToken) As IDocument Implements IDocument.Read
        VerifyNotDisposed()

        _actualDocument.Read(cancellationToken)
        Return Me
    End Function

    ''' <summary>
    ''' Forwards the flag unchanged to the document wrapped at call time.
    ''' </summary>
    Public Sub UpgradeCustomProperties(upgradeAssemblyComponents As Boolean) Implements IDocument.UpgradeCustomProperties
        VerifyNotDisposed()
        _actualDocument.UpgradeCustomProperties(upgradeAssemblyComponents)
    End Sub
End Class
