' Wraps one feature of a document as a node in a tree: each holder keeps its feature info, its
' parent document and parent feature, and a dictionary of child holders keyed by their feature
' info. The base methods are placeholders that derived classes override. Parameter calls return an
' empty collection, an empty value or True, connection calls only trace and return True, and
' UpdateFeatures does nothing. GetFeatures fills the children on demand, while handler attachment
' and disposal both walk down the child tree recursively.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Collections.Generic
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Diagnostics
Imports SWInterop = SolidWorks.Interop.sldworks
Imports SWConst = SolidWorks.Interop.swconst

Public Class FeatureHolder
    Implements IDisposable

#Region "Fields"
    Private _info As IFeatureInfo
    ''' <summary>
    ''' Keys are the children's feature info objects. Dispose disposes each child holder and then
    ''' removes its entry.
    ''' </summary>
    Private _childFeatures As New FeatureHolderDictionary
    Private _parentdocument As DocumentHolder
    Private _parentFeature As FeatureHolder
    Private _isBusy As Boolean = False
    Private _handlersAttached As Boolean
    Private _isDisposed As Boolean = False

#End Region

#Region "Constructors"

    ''' <summary>
    ''' parentDocument must not be Nothing, since its HandlersAttached flag is read here. A holder
    ''' created after the document's handlers were added is attached at once, so it stays in step
    ''' with the rest of the tree.
    ''' </summary>
    Friend Sub New(ByVal info As IFeatureInfo, _
                   ByVal parentDocument As DocumentHolder, _
                   ByVal parentFeature As FeatureHolder)
        _info = info
        _parentdocument = parentDocument
        _parentFeature = parentFeature

        ' add handlers if the ParentDocument handlers
        ' are already attached
        If _parentdocument.HandlersAttached Then
            AddHandlers()
        End If
    End Sub
#End Region

#Region "Properties"

    Public ReadOnly Property Info() As IFeatureInfo
        Get
            Return _info
        End Get
    End Property

    Public ReadOnly Property ChildFeatures() As FeatureHolderDictionary
        Get
            Return _childFeatures
        End Get
    End Property

    Public ReadOnly Property ParentDocument() As DocumentHolder
        Get
            Return _parentdocument
        End Get
    End Property

    Public ReadOnly Property ParentFeature() As FeatureHolder
        Get
            Return _parentFeature
        End Get
    End Property

    ''' <summary>
    ''' Only derived classes can set this; the base class never changes it from False.
    ''' </summary>
    Public Property IsBusy() As Boolean
        Get
            Return _isBusy
        End Get
        Protected Set(ByVal value As Boolean)
            _isBusy = value
        End Set
    End Property

#End Region

#Region "Parameters"

    Public Overridable Function GetParameters() As ParameterInfoCollection
        Return New SolbeLia.Interfaces.ParameterInfoCollection
    End Function

    Public Overridable Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue
        Return ParameterValue.Empty
    End Function

    Public Overridable Function SetParameterValue(ByVal parameter As IParameterInfo, _
                                                  ByVal configuration As IConfigurationInfo, _
                                                  ByVal newValue As ParameterValue) As Boolean
        Return True
    End Function

#End Region

#Region "Features"

    Public Overridable Function GetFeatures() As SolbeLia.Interfaces.FeatureInfoCollection
        Dim myFeatures As New FeatureInfoCollection

        ' An empty dictionary is treated as not yet loaded, so UpdateFeatures runs on every call
        ' while a feature has no children. In the base class this yields an empty collection.
        If _childFeatures.Count = 0 Then
            UpdateFeatures()
        End If

        ' The result is built from a copied list of the keys, so callers get feature infos rather
        ' than holders. Later changes to the dictionary do not affect a collection already
        ' returned.
        myFeatures = New FeatureInfoCollection( _
            Linq.Enumerable.ToList(_childFeatures.Keys))

        Return myFeatures
    End Function

#Region "Updating Feature Store"

    ''' <summary>
    ''' Derived classes fill ChildFeatures here; GetFeatures calls it only when the dictionary is
    ''' empty.
    ''' </summary>
    Protected Overridable Sub UpdateFeatures()
        'overridden in concrete classes only
    End Sub

#End Region

#End Region

#Region "Connection Methods"

    ''' <summary>
    ''' All three connection methods only write a trace line using Info's string form and report
    ''' success.
    ''' </summary>
    Public Overridable Function OpenConnection() As Boolean
        StructuredTraceSource.Instance.TraceInformation( _
           String.Format("Opening connection to {0}", Info))
        Return True
    End Function

    Public Overridable Function CloseConnection() As Boolean
        StructuredTraceSource.Instance.TraceInformation( _
           String.Format("Closing connection to {0}", Info))
        Return True
    End Function

    Public Overridable Function CommitChanges() As Boolean
        StructuredTraceSource.Instance.TraceInformation( _
           String.Format("Committing changes to {0}", Info))
        Return True
    End Function

#End Region

#Region "Handlers"

    ''' <summary>
    ''' Is true when handlers are attached, false if not
    ''' Protected set by Add and Remove handlers
    ''' </summary>
    Protected ReadOnly Property HandlersAttached() As Boolean
        Get
            Return _handlersAttached
        End Get
    End Property

    ''' <summary>
    ''' Each child is attached before this holder's flag is set. ToArray makes the loop run over a
    ''' fixed copy of the values.
    ''' </summary>
    Protected Friend Overridable Sub AddHandlers()
        For Each feature As FeatureHolder In ChildFeatures.Values.ToArray
            feature.AddHandlers()
        Next
        _handlersAttached = True
    End Sub

    ''' <summary>
    ''' Mirrors AddHandlers: children are detached first, then this holder's flag is cleared.
    ''' </summary>
    Protected Friend Overridable Sub RemoveHandlers()
        For Each feature As FeatureHolder In ChildFeatures.Values.ToArray
            feature.RemoveHandlers()
        Next
        _handlersAttached = False
    End Sub

#End Region

#Region "IDispose"

    ''' <summary>
    ''' Is true when object has been disposed, false when not
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _isDisposed
        End Get
    End Property

    ''' <summary>
    ''' Cleanup runs only on the first call. Handlers are detached, then each child is disposed and
    ''' removed while looping over a copied array of pairs. Removing entries while enumerating the
    ''' dictionary itself would throw. Clearing info and parent references leaves Info,
    ''' ParentDocument and ParentFeature returning Nothing afterwards.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
            End If

            RemoveHandlers()

            ' dispose of features
            For Each pair As KeyValuePair(Of SolbeLia.Interfaces.IFeatureInfo, FeatureHolder) _
                In _childFeatures.ToArray
                pair.Value.Dispose()
                _childFeatures.Remove(pair.Key)
            Next

            _info = Nothing
            _parentdocument = Nothing
            _parentFeature = Nothing
        End If
        ' Set outside the check, so repeated calls simply leave it True.
        _isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to call a finalizer for this object, since cleanup has already
        ' run.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class

Public Class FeatureHolderDictionary
    Inherits Dictionary(Of IFeatureInfo, FeatureHolder)
End Class
