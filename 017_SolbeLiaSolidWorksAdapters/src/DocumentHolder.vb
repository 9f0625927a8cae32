' Wraps one CAD document in a base holder that keeps its full path, an uppercase file-name key,
' the dispatcher of the constructing thread and a lazily filled dictionary of root feature
' holders. Feature lookups fill that dictionary on demand through the overridable UpdateFeatures,
' then walk down each holder's ChildFeatures by following ParentFeature links. The connection,
' configuration, document-info and handler members are overridable defaults that here only log,
' record a flag or return empty values. Invalidate disposes and rebuilds the feature cache before
' raising InvalidateDocument, and Dispose disposes every cached feature holder once.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Linq
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Functions
Imports SolbeLia.SolidWorks.Adapters.Templates

Public Class DocumentHolder
    Implements IDisposable
    Implements IDocumentInfo

    ''' <summary>
    ''' Set by AddHandlers and cleared by RemoveHandlers, and read back through HandlersAttached.
    ''' </summary>
    Private _handlersAttached As Boolean
    Private _dataAdapter As DocumentDataAdapter
    ''' <summary>
    ''' Captured from whichever thread runs the constructor, so it is that thread's dispatcher.
    ''' </summary>
    Private _dispatcher As System.Windows.Threading.Dispatcher
    Private _key As String
    Private _features As FeatureHolderDictionary
    ''' <summary>
    ''' Holds a reference to the DocumentInfo for this document.
    ''' </summary>
    ''' <remarks>This will be null if no one requests the DocumentInfo</remarks>
    Private _info As IDocumentInfo
    Public Event DocumentNameChanged As DocumentNameChangedEventHandler
    Public Event DocumentDestroyed As DocumentDestroyedEventHandler
    Public Event InvalidateDocument As EventHandler(Of Interfaces.InvalidateDocumentEventArgs)
    Public Event EntityRenamed As EntityRenamedEventHandler
    Private _isDisposed As Boolean
    Private _fullPath As String

    Public Delegate Sub EntityRenamedEventHandler(sender As Object, e As EntityRenamedEventArgs)

    Protected Sub New(dataAdapter As DocumentDataAdapter,
                      fullPath As String)
        _features = New FeatureHolderDictionary
        _isDisposed = False
        _dataAdapter = dataAdapter
        _fullPath = fullPath
        ' Only the file name is kept, so "C:\parts\Bracket.sldprt" and "D:\old\bracket.SLDPRT"
        ' both give "BRACKET.SLDPRT", and the second added to a DocumentHolderDictionary makes its
        ' Add throw; fullPath must not be Nothing, or ToUpper fails.
        _key = Path.GetFileName(fullPath).ToUpper
        _dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
    End Sub

    Protected Friend ReadOnly Property HandlersAttached As Boolean
        Get
            Return _handlersAttached
        End Get
    End Property

    Public ReadOnly Property DataAdapter() As DocumentDataAdapter
        Get
            Return _dataAdapter
        End Get
    End Property

    Public ReadOnly Property Dispatcher() As System.Windows.Threading.Dispatcher
        Get
            Return _dispatcher
        End Get
    End Property

    ''' <summary>
    ''' The Friend setter is used by DocumentHolderDictionary when it re-keys an entry; changing Key
    ''' any other way leaves the dictionary entry under the old key.
    ''' </summary>
    Public Property Key() As String
        Get
            Return _key
        End Get
        Friend Set(ByVal value As String)
            _key = value
        End Set
    End Property

    Public ReadOnly Property Features() As FeatureHolderDictionary
        Get
            Return _features
        End Get
    End Property

    Public Property Info() As IDocumentInfo
        Get
            ' GetDocumentInfo returns Nothing in this class, so without an override _info stays
            ' Nothing and every read calls GetDocumentInfo again.
            If _info Is Nothing Then
                _info = GetDocumentInfo()
            End If
            Return _info
        End Get
        Protected Set(value As IDocumentInfo)
            _info = value
        End Set
    End Property

#Region " Events "

    Protected Sub OnDocumentNameChanged(e As DocumentNameChangedEventArgs)
        RaiseEvent DocumentNameChanged(Me, e)
    End Sub

    Protected Sub OnDocumentDestroyed(e As DocumentDestroyedEventArgs)
        RaiseEvent DocumentDestroyed(Me, e)
    End Sub

    Protected Sub OnInvalidateDocument(e As InvalidateDocumentEventArgs)
        RaiseEvent InvalidateDocument(Me, e)
    End Sub

    Protected Sub OnEntityRenamed(e As EntityRenamedEventArgs)
        RaiseEvent EntityRenamed(Me, e)
    End Sub

#End Region

    ''' <summary>
    ''' Overrides must call this base method for HandlersAttached to report True.
    ''' </summary>
    Protected Friend Overridable Sub AddHandlers()
        _handlersAttached = True
    End Sub

    Protected Friend Overridable Sub RemoveHandlers()
        _handlersAttached = False
    End Sub

    Public Overridable Sub VerifyConnectionStatus()
        'base class does nothing in this one
    End Sub

    Protected Overridable Function GetDocumentInfo() As IDocumentInfo
        Return Nothing
    End Function

    ' should return the root-level features which...for
    ' assemblies are components; for parts the features
    Public Function GetFeatures() As FeatureInfoCollection
        Dim newInfo As New FeatureInfoCollection
        ' An empty cache triggers UpdateFeatures on every call, so a document with no root
        ' features runs the update each time.
        If Features.Count = 0 Then
            UpdateFeatures()
        End If
        ' The result is built from the dictionary's keys, so only root-level entries are returned,
        ' never child features.
        newInfo = New FeatureInfoCollection(_features.Keys.ToList)

        Return newInfo
    End Function

    ''' <summary>
    ''' Overrides are expected to fill the Features dictionary; this base version only writes a
    ''' trace line, so GetFeatures returns an empty collection.
    ''' </summary>
    Protected Overridable Sub UpdateFeatures()
        Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation(
            String.Format("Updating features of {0} using {1}", FileName, Me.GetType().Name))
    End Sub

    Public Overridable Function GetConfigurations() As ConfigurationInfoCollection
        Dim configurations As New ConfigurationInfoCollection
        Return configurations
    End Function

    ''' <summary>
    ''' Resolves recursively from the root down: for info C whose parent is B, whose parent is A, A
    ''' is found in _features, B in A's ChildFeatures and C in B's ChildFeatures. Returns Nothing as
    ''' soon as any level is missing.
    ''' </summary>
    Public Function GetFeatureByFeatureInfo(featureInfo As IFeatureInfo) As FeatureHolder
        If _isDisposed Then Throw New ObjectDisposedException(Me.GetType.Name)
        If featureInfo Is Nothing Then Throw New ArgumentException("featureInfo")

        If Features.Count = 0 Then
            ' Called only to fill the cache; the returned collection is discarded.
            GetFeatures()
        End If
        Dim newFeature As FeatureHolder = Nothing

        If featureInfo.ParentFeature Is Nothing Then
            ' The match relies on how the dictionary compares IFeatureInfo keys.
            If _features.ContainsKey(featureInfo) Then
                newFeature = _features(featureInfo)
            End If
        Else
            Dim feature = GetFeatureByFeatureInfo(featureInfo.ParentFeature)
            If feature IsNot Nothing Then
                newFeature = GetFeatureByFeatureInfo(feature, featureInfo)
            End If
        End If
        Return newFeature
    End Function

    ''' <summary>
    ''' Handles one step below a known parent, asking the parent holder to load its children when it
    ''' has none yet.
    ''' </summary>
    Private Function GetFeatureByFeatureInfo(parentFeature As FeatureHolder,
                                             featureInfo As IFeatureInfo) As FeatureHolder
        If _isDisposed Then Throw New ObjectDisposedException(Me.GetType.Name)
        If featureInfo Is Nothing Then Throw New ArgumentException("featureInfo")
        If parentFeature Is Nothing Then Throw New ArgumentException("parentFeature")

        Dim newFeature As FeatureHolder = Nothing
        If parentFeature.ChildFeatures.Count = 0 Then
            parentFeature.GetFeatures()
        End If
        If parentFeature.ChildFeatures.ContainsKey(featureInfo) Then
            newFeature = parentFeature.ChildFeatures(featureInfo)
        End If
        Return newFeature
    End Function

    Public Overridable Function OpenConnection() As Boolean
        Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation(
            String.Format("Opening connection to {0}", FileName))
        Return True
    End Function

    Public Overridable Function CloseConnection() As Boolean
        Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation(
            String.Format("Closing connection to {0}", FileName))
        Return True
    End Function

    Public Overridable Function CommitChanges() As Boolean
        Library.Diagnostics.StructuredTraceSource.Instance.TraceInformation(
            String.Format("Committing changes to {0}", FileName))
        Return True
    End Function

    ''' <summary>
    ''' rebuilds the features and raises the InvalidateDocument event so that
    ''' listeners can revert changes in the user interface
    ''' </summary>
    Friend Sub Invalidate()

        ' The loop runs over a snapshot, so the enumeration is unaffected if a disposal changes
        ' the dictionary.
        For Each f In Features.Values.ToArray
            f.Dispose()
        Next
        Features.Clear()
        ' generate the features and configurations
        Me.GetFeatures()
        Me.GetConfigurations()
        ' Nothing for the feature, parameter and configuration marks the whole document as
        ' invalid.
        OnInvalidateDocument(
        New InvalidateDocumentEventArgs(Me, Nothing, Nothing, Nothing))
    End Sub

    ''' <summary>
    ''' raises the InvalidateDocument event so that listeners
    ''' can revert changes in the user interface
    ''' </summary>
    Friend Sub Invalidate(feature As IFeatureInfo,
                          parameter As IParameterInfo,
                          configuration As IConfigurationInfo)
        ' This overload leaves the feature cache untouched and only reports the given entity.
        OnInvalidateDocument(
            New InvalidateDocumentEventArgs(Me,
                                            feature,
                                            parameter,
                                            configuration))
    End Sub

    ''' <summary>
    ''' Handles disposing this object and its contents
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The guard makes repeated calls skip cleanup; only handler removal depends on disposing,
        ' and feature holders are disposed either way.
        If Not _isDisposed Then
            If disposing Then
                ' unhook handlers
                RemoveHandlers()
            End If

            ' A snapshot is needed because removing entries while enumerating the dictionary
            ' itself throws InvalidOperationException.
            For Each p In _features.ToArray
                p.Value.Dispose()
                _features.Remove(p.Key)
            Next
        End If
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Overridable ReadOnly Property ActiveConfiguration() As String Implements IDocumentInfo.ActiveConfiguration
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Path.GetExtension keeps the leading dot, so "Bracket.sldprt" gives ".sldprt".
    ''' </summary>
    Public ReadOnly Property FileExtension() As String Implements IDocumentInfo.FileExtension
        Get
            Return Path.GetExtension(_fullPath)
        End Get
    End Property

    Public ReadOnly Property FileName() As String Implements IDocumentInfo.FileName
        Get
            Return Path.GetFileName(_fullPath)
        End Get
    End Property

    Public ReadOnly Property FullPath() As String Implements IDocumentInfo.FullPath
        Get
            Return _fullPath
        End Get
    End Property

    ''' <summary>
    ''' Changes FullPath, FileName and FileExtension but not Key, which is fixed at construction
    ''' unless the owning dictionary re-keys it.
    ''' </summary>
    Protected Sub SetFullPath(value As String)
        _fullPath = value
    End Sub

    Public Overridable ReadOnly Property Type() As DocumentType Implements IDocumentInfo.Type
        Get
            Return DocumentType.Unknown
        End Get
    End Property

    Public Overrides Function ToString() As String
        Dim shortName = Path.GetFileName(_fullPath)
        ' For example, a holder for "C:\parts\Bracket.sldprt" returns its type name followed by "
        ' for Bracket.sldprt".
        Return String.Format("{0} for {1}", Me.GetType.Name, shortName)
    End Function

End Class
