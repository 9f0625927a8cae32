' Base for a tree of presenters that share one service container and document manager mode
' presenter, both taken from the root's constructor argument. Children live in an observable
' collection, and adding one also registers it with the tree root through an overridable hook.
' Update, value refresh, visibility and selection-cache notifications recurse down the tree. The
' first three stop on cancellation and skip the subtree under a node that is not visible. Disposal
' cascades to every child.
Imports System.Collections.ObjectModel
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public MustInherit Class UserInterfaceElementPresenter
    Inherits PresenterBase

    Protected Sub New(documentManagerPresenter As DocumentManagerModePresenter)
        MyBase.New(documentManagerPresenter.ServiceContainer)
        _documentManagerModePresenter = documentManagerPresenter
    End Sub

    ''' <summary>
    ''' A child takes its parent's service container and document manager mode presenter; the other
    ''' constructor leaves Parent as Nothing, which makes that presenter a root.
    ''' </summary>
    Protected Sub New(parent As UserInterfaceElementPresenter)
        MyBase.New(parent.ServiceContainer)
        _documentManagerModePresenter = parent.DocumentManagerModePresenter
        _parent = parent
    End Sub

    Private _root As UserInterfaceElementPresenter
    Public ReadOnly Property Root As UserInterfaceElementPresenter
        Get
            ' Walks up the parent chain on first access and caches the result, e.g. a grandchild
            ' reaches its grandparent in two steps; _parent is only set by the constructor, so the
            ' cached root stays valid.
            If _root Is Nothing Then
                _root = Me
                While _root._parent IsNot Nothing
                    _root = _root._parent
                End While
            End If
            Return _root
        End Get
    End Property

    Private ReadOnly _documentManagerModePresenter As DocumentManagerModePresenter
    Public ReadOnly Property DocumentManagerModePresenter As DocumentManagerModePresenter
        Get
            Return _documentManagerModePresenter
        End Get
    End Property

    Private _parent As UserInterfaceElementPresenter
    Public ReadOnly Property Parent As UserInterfaceElementPresenter
        Get
            Return _parent
        End Get
    End Property

    Public Overridable ReadOnly Property Height As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Overridable ReadOnly Property Id As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable ReadOnly Property ToolTip As String
        Get
            Return String.Empty
        End Get
    End Property

    Public Overridable ReadOnly Property Width As Double
        Get
            Return Double.NaN
        End Get
    End Property

    Public Function FindChildren(Of T As UserInterfaceElementPresenter)() As IEnumerable(Of T)
        ' Lazy query: it filters the live children when it is enumerated, not when the method is
        ' called.
        Return _children.Where(Function(child) TypeOf child Is T).Select(Function(child) DirectCast(child, T))
    End Function

    Public Function FindDescendants(Of T As UserInterfaceElementPresenter)() As List(Of T)
        Dim descendants = New List(Of T)

        ' Direct matches come first, then each child's matches in child order, e.g. children A (a
        ' T) and B, where B's child C is a T, give [A, C].
        descendants.AddRange(FindChildren(Of T))

        For Each child In _children
            descendants.AddRange(child.FindDescendants(Of T))
        Next

        Return descendants
    End Function

    Public Overridable Sub RequestUpdateValue(token As Threading.CancellationToken)
        If token.IsCancellationRequested Then
            Exit Sub
        End If

        If Not IsVisible Then
            Exit Sub
        End If

        For Each child In _children
            If token.IsCancellationRequested Then
                Exit Sub
            End If

            child.RequestUpdateValue(token)
        Next child
    End Sub

    Public Overridable Sub Update(token As Threading.CancellationToken)
        If token.IsCancellationRequested Then
            Exit Sub
        End If

        ' Visibility is refreshed first, so the IsVisible check below sees the state for this pass
        ' before any children are updated.
        UpdateVisibility(token)
        If Not IsVisible Then
            Exit Sub
        End If

        For Each child In _children
            If token.IsCancellationRequested Then
                Exit Sub
            End If

            child.Update(token)
        Next
    End Sub

    Private ReadOnly _children As New ObservableCollection(Of UserInterfaceElementPresenter)

    Public ReadOnly Property Children As ObservableCollection(Of UserInterfaceElementPresenter)
        Get
            Return _children
        End Get
    End Property

    Protected Overridable Sub RegisterChild(child As UserInterfaceElementPresenter)
    End Sub

    Public Overridable Sub AddChild(child As UserInterfaceElementPresenter)
        ' Duplicates are not checked. The hook runs on Root rather than on this presenter, so the
        ' root sees each child added through this method anywhere in the tree.
        _children.Add(child)
        Root.RegisterChild(child)
    End Sub

    Public Overridable Sub RemoveChild(child As UserInterfaceElementPresenter)
        ' The child is not disposed here, and once it is removed, disposing this presenter no
        ' longer reaches it.
        If _children.Contains(child) Then
            _children.Remove(child)
        End If
    End Sub

    Public Overridable Sub NotifySelectionCacheItemChanged(cacheItem As CacheItem)
        ' Forwarded to every child regardless of visibility or cancellation.
        For Each child In Me.Children
            child.NotifySelectionCacheItemChanged(cacheItem)
        Next
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Children are disposed before the base, whatever the disposing flag.
        For Each child In Me.Children
            child.Dispose()
        Next
        MyBase.Dispose(disposing)
    End Sub

    Public Overridable Sub UpdateVisibility(token As Threading.CancellationToken)
        ' A cancelled or disposed presenter does nothing; this base version only propagates
        ' downward and leaves any change to its own visibility to overrides.
        If token.IsCancellationRequested Or Me.IsDisposed Then
            Exit Sub
        End If

        If Not Me.IsVisible Then
            Exit Sub
        End If

        For Each child In Me.Children
            If token.IsCancellationRequested Then
                Exit Sub
            End If

            child.UpdateVisibility(token)
        Next
    End Sub

End Class
End Namespace
