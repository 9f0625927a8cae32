' Indexes document holders by their uppercase file-name key and re-raises each holder's events as
' its own, so a listener subscribes once for all documents. Add and Remove attach and detach the
' four holder events along with the entry, and each membership change raises PropertyChanged for
' Keys and Values. A name change re-keys the entry from the event's old and new names, and a
' destroyed event drops the entry before it is relayed.
Imports System.ComponentModel

Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Functions

Public Class DocumentHolderDictionary
    Inherits Dictionary(Of String, DocumentHolder)
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' raised when the document data has changed in a manner which
    ''' invalidates the UI.
    ''' </summary>
    ''' <remarks>
    ''' for example, when a configuration is deleted in CAD, the document
    ''' data will have to be recreated and therefore any lingering
    ''' references to objects which no longer exist in the object
    ''' model are removed and this event is raised to
    ''' allow them to be updated.
    ''' </remarks>
    Public Event InvalidateDocument As EventHandler(Of InvalidateDocumentEventArgs)
    Public Event DocumentNameChanged As EventHandler(Of DocumentNameChangedEventArgs)
    Public Event DocumentDestroyed As EventHandler(Of DocumentDestroyedEventArgs)
    Public Event EntityRenamed As EventHandler(Of EntityRenamedEventArgs)

    ''' <summary>
    ''' Hides the base Add and takes the key from holder.Key; a duplicate key throws from the base
    ''' Add before any handler is attached.
    ''' </summary>
    Friend Shadows Sub Add(holder As DocumentHolder)

        MyBase.Add(holder.Key, holder)

        AddHandler holder.DocumentDestroyed, AddressOf DocumentDestroyedHandler
        AddHandler holder.InvalidateDocument, AddressOf InvalidateDocumentHandler
        AddHandler holder.DocumentNameChanged, AddressOf DocumentNameChangedHandler
        AddHandler holder.EntityRenamed, AddressOf EntityRenamedHandler

        OnPropertyChanged(New PropertyChangedEventArgs("Keys"))
        OnPropertyChanged(New PropertyChangedEventArgs("Values"))
    End Sub

    Private Sub RemoveHandlers(holder As DocumentHolder)
        RemoveHandler holder.DocumentDestroyed, AddressOf DocumentDestroyedHandler
        RemoveHandler holder.InvalidateDocument, AddressOf InvalidateDocumentHandler
        RemoveHandler holder.DocumentNameChanged, AddressOf DocumentNameChangedHandler
        RemoveHandler holder.EntityRenamed, AddressOf EntityRenamedHandler
    End Sub

    Friend Shadows Sub Remove(holder As DocumentHolder)
        ' Nothing happens when the key is absent, so no handlers are detached in that case.
        If ContainsKey(holder.Key) Then
            MyBase.Remove(holder.Key)
            RemoveHandlers(holder)
            OnPropertyChanged(New PropertyChangedEventArgs("Keys"))
            OnPropertyChanged(New PropertyChangedEventArgs("Values"))
        End If
    End Sub

    ''' <summary>
    ''' The holder is removed and re-added so its handlers are detached and reattached around the
    ''' key change. For example, "A.SLDPRT" becomes "B.SLDPRT" under a new entry. Add throws if
    ''' newKey already exists, leaving the holder out of the dictionary. PropertyChanged fires for
    ''' remove, add and here.
    ''' </summary>
    Private Sub ChangeHolderKey(oldKey As String,
                                newKey As String)
        Dim holder As DocumentHolder = Nothing
        If Me.ContainsKey(oldKey) Then
            holder = Me(oldKey)
            Remove(holder)
            holder.Key = newKey
            Add(holder)
            OnPropertyChanged(New PropertyChangedEventArgs("Keys"))
            OnPropertyChanged(New PropertyChangedEventArgs("Values"))
        End If
    End Sub

    Private Sub DocumentNameChangedHandler(sender As Object, e As DocumentNameChangedEventArgs)
        ' Both names are uppercased to match the stored key; if OldName differs from that bare
        ' file name, nothing is re-keyed and only the event is relayed.
        ChangeHolderKey(e.OldName.ToUpper, e.NewName.ToUpper)
        OnDocumentNameChanged(e)
    End Sub

    Private Sub EntityRenamedHandler(sender As Object, e As EntityRenamedEventArgs)
        OnEntityRenamed(e)
    End Sub

    Private Sub DocumentDestroyedHandler(sender As Object, e As DocumentDestroyedEventArgs)
        Dim holder = DirectCast(sender, DocumentHolder)
        ' The base Remove is called directly, so the entry is dropped without a key check, and
        ' listeners of DocumentDestroyed already see the dictionary without it.
        MyBase.Remove(holder.Key)
        RemoveHandlers(holder)
        OnDocumentDestroyed(e)
        OnPropertyChanged(New PropertyChangedEventArgs("Keys"))
        OnPropertyChanged(New PropertyChangedEventArgs("Values"))
    End Sub

    Private Sub InvalidateDocumentHandler(sender As Object, e As InvalidateDocumentEventArgs)
        OnInvalidateDocument(e)
    End Sub
#Region " Events "
    Protected Sub OnInvalidateDocument(e As InvalidateDocumentEventArgs)
        RaiseEvent InvalidateDocument(Me, e)
    End Sub

    Protected Sub OnDocumentNameChanged(e As DocumentNameChangedEventArgs)
        RaiseEvent DocumentNameChanged(Me, e)
    End Sub

    Public Sub OnEntityRenamed(e As EntityRenamedEventArgs)
        RaiseEvent EntityRenamed(Me, e)
    End Sub

    Protected Sub OnDocumentDestroyed(e As DocumentDestroyedEventArgs)
        RaiseEvent DocumentDestroyed(Me, e)
    End Sub
#End Region

    Public Event PropertyChanged(sender As Object,
                                 e As PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Raised with "Keys" and "Values" after each change so bindings on those properties refresh.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(e As System.ComponentModel.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

End Class
