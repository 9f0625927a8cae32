' Acts as a composite data adapter that forwards every document, feature, parameter or file-name
' request to the first child in Adapters whose CanProvideDataFor accepts the argument. When no
' child accepts, it returns a neutral default instead. Children are wired up by the
' collection-change handler at the end. That handler gives each child the current selection
' provider, subscribes to its four events and re-raises those events from this object.
' _attachedAdapters mirrors the wired children so they can be unhooked even when the collection
' reports a reset, and Dispose disposes and removes all children.
Imports System.Collections.Specialized

Public Class DocumentDataAdapter
    Implements IDocumentDataAdapter
    Implements IDisposable

    ''' <summary>
    ''' WithEvents lets the Handles clause below attach _adapters_CollectionChanged as soon as the
    ''' field is initialised, so adapters added at any time after construction get wired.
    ''' </summary>
    Private WithEvents _adapters As New DocumentDataAdapterCollection
    Private _selectionProvider As ISelectionProvider
    ''' <summary>
    ''' Records the children that are currently subscribed to. A reset notification carries no old
    ''' items, so this list is the only record of what must be unhooked.
    ''' </summary>
    Private ReadOnly _attachedAdapters As New List(Of IDocumentDataAdapter)

    Public ReadOnly Property Adapters() As DocumentDataAdapterCollection
        Get
            Return _adapters
        End Get
    End Property

    ''' <summary>
    ''' Children receive this value only when they are added to Adapters. Setting it later does not
    ''' reach adapters already attached, and removed adapters have it set back to Nothing.
    ''' </summary>
    Public Property SelectionProvider() As ISelectionProvider Implements IDocumentDataAdapter.SelectionProvider
        Get
            Return _selectionProvider
        End Get
        Set(ByVal value As ISelectionProvider)
            _selectionProvider = value
        End Set
    End Property

    ''' <summary>
    ''' Used by GetContextName as the fallback name when no child accepts the file; subclasses may
    ''' override it.
    ''' </summary>
    Public Overridable ReadOnly Property ContextName() As String Implements IDocumentDataAdapter.ContextName
        Get
            Return "None"
        End Get
    End Property

    ''' <summary>
    ''' For example, when no child accepts the file name the result is this object's own
    ''' ContextName, which is None unless overridden.
    ''' </summary>
    Public Function GetContextName(ByVal documentFileName As String) As String Implements IDocumentDataAdapter.GetContextName
        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(documentFileName)

        If myAdapter IsNot Nothing Then
            Return myAdapter.ContextName
        End If

        Return ContextName
    End Function

    ''' <summary>
    ''' False means either that no child accepts the document or that the accepting child returned
    ''' False; the same holds for CloseConnection and CommitChanges.
    ''' </summary>
    Public Function OpenConnection(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.OpenConnection
        Dim result As Boolean = False

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(document)
        If myAdapter IsNot Nothing Then
            result = myAdapter.OpenConnection(document)
        End If

        Return result
    End Function

    Public Function CloseConnection(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CloseConnection
        Dim result As Boolean = False

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(document)
        If myAdapter IsNot Nothing Then
            result = myAdapter.CloseConnection(document)
        End If

        Return result
    End Function

    Public Function CommitChanges(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CommitChanges
        Dim result As Boolean = False

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(document)
        If myAdapter IsNot Nothing Then
            result = myAdapter.CommitChanges(document)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Each of the four events is re-raised from the matching private handler, which is what child
    ''' adapters are subscribed to. Subscribers therefore see this composite as sender rather than
    ''' the child, and a subclass can intercept an event by overriding its On method.
    ''' </summary>
    Public Event DocumentDestroyed As EventHandler(Of DocumentDestroyedEventArgs) Implements IDocumentDataAdapter.DocumentDestroyed
    Protected Overridable Overloads Sub OnDocumentDestroyed(ByVal e As DocumentDestroyedEventArgs)
        RaiseEvent DocumentDestroyed(Me, e)
    End Sub
    Private Overloads Sub DocumentDestroyedHandler(ByVal sender As Object, ByVal e As DocumentDestroyedEventArgs)
        OnDocumentDestroyed(e)
    End Sub

    Public Event DocumentNameChanged As EventHandler(Of DocumentNameChangedEventArgs) Implements IDocumentDataAdapter.DocumentNameChanged
    Protected Overridable Overloads Sub OnDocumentNameChanged(ByVal e As DocumentNameChangedEventArgs)
        RaiseEvent DocumentNameChanged(Me, e)
    End Sub
    Private Overloads Sub DocumentNameChangedHandler(ByVal sender As Object, ByVal e As DocumentNameChangedEventArgs)
        OnDocumentNameChanged(e)
    End Sub

    Public Event InvalidateDocument As EventHandler(Of InvalidateDocumentEventArgs) Implements IDocumentDataAdapter.InvalidateDocument
    Protected Overridable Overloads Sub OnInvalidateDocument(ByVal e As InvalidateDocumentEventArgs)
        RaiseEvent InvalidateDocument(Me, e)
    End Sub
    Private Overloads Sub InvalidateDocumentHandler(ByVal sender As Object, ByVal e As InvalidateDocumentEventArgs)
        OnInvalidateDocument(e)
    End Sub

    Public Event EntityRenamed As EventHandler(Of EntityRenamedEventArgs) Implements IDocumentDataAdapter.EntityRenamed
    Protected Overridable Overloads Sub OnEntityRenamed(ByVal e As EntityRenamedEventArgs)
        RaiseEvent EntityRenamed(Me, e)
    End Sub
    Private Overloads Sub EntityRenamedHandler(ByVal sender As Object, ByVal e As EntityRenamedEventArgs)
        OnEntityRenamed(e)
    End Sub

    Public Function GetConfigurations(ByVal document As IDocumentInfo) As ConfigurationInfoCollection Implements IDocumentDataAdapter.GetConfigurations
        ' Starts as an empty collection, so callers get an empty result rather than Nothing when
        ' no child accepts the document.
        Dim result As New ConfigurationInfoCollection

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(document)
        If myAdapter IsNot Nothing Then
            result = myAdapter.GetConfigurations(document)
        End If

        Return result
    End Function

    Public Function GetDocument(ByVal documentName As String) As IDocument Implements IDocumentDataAdapter.GetDocument
        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(documentName)

        If myAdapter IsNot Nothing Then
            Return myAdapter.GetDocument(documentName)
        End If

        Return Nothing
    End Function

    Public Function GetDocumentInfo(ByVal documentName As String) As IDocumentInfo Implements IDocumentDataAdapter.GetDocumentInfo
        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(documentName)

        If myAdapter IsNot Nothing Then
            Return myAdapter.GetDocumentInfo(documentName)
        End If

        Return Nothing
    End Function

    Public Function GetReferencingDocuments(ByVal document As IDocumentInfo) As IDocumentInfo() Implements IDocumentDataAdapter.GetReferencingDocuments
        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(document)

        If myAdapter IsNot Nothing Then
            Return myAdapter.GetReferencingDocuments(document)
        End If

        ' With no accepting child the result is a zero-length array, not Nothing;
        ' GetReferencedDocuments behaves the same way.
        Return (New List(Of IDocumentInfo)()).ToArray()
    End Function

    Public Function GetReferencedDocuments(ByVal document As IDocumentInfo) As IDocumentInfo() Implements IDocumentDataAdapter.GetReferencedDocuments
        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(document)

        If myAdapter IsNot Nothing Then
            Return myAdapter.GetReferencedDocuments(document)
        End If

        Return (New List(Of IDocumentInfo)()).ToArray()
    End Function

    Public Function GetFeatures(ByVal document As IDocumentInfo) As FeatureInfoCollection Implements IDocumentDataAdapter.GetFeatures
        Dim result As New FeatureInfoCollection

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(document)
        If myAdapter IsNot Nothing Then
            result = myAdapter.GetFeatures(document)
        End If

        Return result
    End Function

    Public Function GetFeatures(ByVal feature As IFeatureInfo) As FeatureInfoCollection Implements IDocumentDataAdapter.GetFeatures
        Dim result As New FeatureInfoCollection

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(feature)
        If myAdapter IsNot Nothing Then
            result = myAdapter.GetFeatures(feature)
        End If

        Return result
    End Function

    Public Function GetParameters(ByVal feature As IFeatureInfo) As ParameterInfoCollection Implements IDocumentDataAdapter.GetParameters
        Dim result As New ParameterInfoCollection()

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(feature)
        If myAdapter IsNot Nothing Then
            result = myAdapter.GetParameters(feature)
        End If

        Return result
    End Function

    Public Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue Implements IDocumentDataAdapter.GetParameterValue
        ' ParameterValue.Empty is the result when no child accepts the parameter. The
        ' configuration is passed through unchanged to the chosen child.
        Dim result As ParameterValue = ParameterValue.Empty

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(parameter)
        If myAdapter IsNot Nothing Then
            result = myAdapter.GetParameterValue(parameter, configuration)
        End If

        Return result
    End Function

    Public Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean Implements IDocumentDataAdapter.SetParameterValue
        Dim result As Boolean = False

        Dim myAdapter As IDocumentDataAdapter = GetValidAdapterFor(parameter)
        If myAdapter IsNot Nothing Then
            result = myAdapter.SetParameterValue(parameter, configuration, newValue)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Uses the same test as the matching GetValidAdapterFor overload, so True here means the
    ''' forwarding methods for that argument will reach an adapter. Each overload asks the children
    ''' in order and stops at the first acceptance.
    ''' </summary>
    Public Function CanProvideDataFor(ByVal document As IDocumentInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(document) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function CanProvideDataFor(ByVal feature As IFeatureInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(feature) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function CanProvideDataFor(ByVal parameter As IParameterInfo) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(parameter) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function CanProvideDataFor(ByVal documentFileName As String) As Boolean Implements IDocumentDataAdapter.CanProvideDataFor
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(documentFileName) = True Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Adapter order decides priority. If children at positions 0 and 1 both accept a file name,
    ''' every call for that name goes to position 0 and position 1 is never asked. Nothing is
    ''' returned when Adapters is empty or no child accepts.
    ''' </summary>
    Private Function GetValidAdapterFor(ByVal documentFileName As String) As IDocumentDataAdapter
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(documentFileName) = True Then
                Return myAdapter
            End If
        Next

        Return Nothing
    End Function

    Private Function GetValidAdapterFor(ByVal document As IDocumentInfo) As IDocumentDataAdapter
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(document) = True Then
                Return myAdapter
            End If
        Next

        Return Nothing
    End Function

    Private Function GetValidAdapterFor(ByVal feature As IFeatureInfo) As IDocumentDataAdapter
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(feature) = True Then
                Return myAdapter
            End If
        Next

        Return Nothing
    End Function

    Private Function GetValidAdapterFor(ByVal parameter As IParameterInfo) As IDocumentDataAdapter
        For Each myAdapter As IDocumentDataAdapter In Adapters
            If myAdapter.CanProvideDataFor(parameter) = True Then
                Return myAdapter
            End If
        Next

        Return Nothing
    End Function

#Region " IDisposable Support "
    ''' <summary>
    ''' Set even when called with disposing False, so a later Dispose(True) will not dispose the
    ''' children.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Enumerates a snapshot so that a child's Dispose, or the Clear below, cannot
                ' alter the collection while it is being walked. Every element is cast to
                ' IDisposable.
                For Each disposableAdapter As IDisposable In Adapters.ToArray()
                    disposableAdapter.Dispose()
                Next

                ' Clearing raises CollectionChanged, and the handler below then unhooks the events
                ' and clears the selection provider of the removed children.
                Adapters.Clear()
            End If
        End If

        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Keeps _attachedAdapters and the event subscriptions in step with Adapters. Removed items are
    ''' detached first and added items attached after, so a replace action swaps the old adapter for
    ''' the new one.
    ''' </summary>
    Private Sub _adapters_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs) Handles _adapters.CollectionChanged
        Dim oldItems As System.Collections.IList = e.OldItems
        Dim newItems As System.Collections.IList = e.NewItems
        ' A reset supplies no item lists, so all previously attached children are treated as
        ' removed and everything now in Adapters as added. After a Clear, for example, attached A
        ' and B are unhooked and nothing is re-attached.
        If e.Action = NotifyCollectionChangedAction.Reset Then
            ' The copy lets the loop below remove entries from _attachedAdapters without changing
            ' the collection it is enumerating.
            oldItems = _attachedAdapters.ToArray()
            newItems = _adapters.ToArray()
        End If

        If oldItems IsNot Nothing Then
            For Each item As IDocumentDataAdapter In oldItems
                item.SelectionProvider = Nothing

                RemoveHandler item.DocumentDestroyed, AddressOf DocumentDestroyedHandler
                RemoveHandler item.InvalidateDocument, AddressOf InvalidateDocumentHandler
                RemoveHandler item.DocumentNameChanged, AddressOf DocumentNameChangedHandler
                RemoveHandler item.EntityRenamed, AddressOf EntityRenamedHandler
                ' Keeps the tracking list matching the set of children that still carry
                ' subscriptions.
                _attachedAdapters.Remove(item)
            Next
        End If

        If newItems IsNot Nothing Then
            For Each item As IDocumentDataAdapter In newItems
                ' Each new child gets the provider value current at this moment.
                item.SelectionProvider = SelectionProvider

                AddHandler item.DocumentDestroyed, AddressOf DocumentDestroyedHandler
                AddHandler item.InvalidateDocument, AddressOf InvalidateDocumentHandler
                AddHandler item.DocumentNameChanged, AddressOf DocumentNameChangedHandler
                AddHandler item.EntityRenamed, AddressOf EntityRenamedHandler
                _attachedAdapters.Add(item)
            Next
        End If
    End Sub

End Class
