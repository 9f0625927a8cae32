' TreeView whose item containers are TreeListViewItem instances at every nesting level, so each
' row can report its depth through Level. Level is computed lazily from the parent container and
' then cached.
Imports System.Windows
Imports System.Windows.Controls

Public Class TreeListView
    Inherits TreeView

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New TreeListViewItem()
    End Function

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        ' The type must match exactly, so instances of subclasses are still wrapped in a new
        ' container.
        Return item.GetType() Is GetType(TreeListViewItem)
    End Function

End Class

Public Class TreeListViewItem
    Inherits TreeViewItem

    Private _level As Integer = -1

    ''' <summary>
    ''' Gets the depth of this item in the tree.
    ''' </summary>
    Public ReadOnly Property Level As Integer
        Get
            ' -1 marks a depth not yet computed. A top-level item has no TreeListViewItem parent
            ' and gets 0, its children get 1, and so on.
            If _level = -1 Then
                Dim parent As TreeListViewItem = TryCast(ItemsControl.ItemsControlFromItemContainer(Me), TreeListViewItem)
                If parent IsNot Nothing Then
                    _level = parent.Level + 1
                Else
                    _level = 0
                End If
            End If
            Return _level
        End Get
    End Property

    Protected Overrides Function GetContainerForItemOverride() As DependencyObject
        Return New TreeListViewItem()
    End Function

    Protected Overrides Function IsItemItsOwnContainerOverride(item As Object) As Boolean
        Return item.GetType() Is GetType(TreeListViewItem)
    End Function

    Public Shadows Function GetVisualChild(index As Integer) As FrameworkElement
        ' Returns Nothing when the child is not a FrameworkElement.
        Return TryCast(MyBase.GetVisualChild(index), FrameworkElement)
    End Function

End Class
