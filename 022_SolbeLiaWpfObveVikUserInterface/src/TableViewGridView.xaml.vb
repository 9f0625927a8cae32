' Lazily walks the tree grid's nodes level by level, and lists a node's parents from the nearest
' one outward.
Imports Syncfusion.UI.Xaml.TreeGrid

Partial Public Class TableViewGridView
    Inherits System.Windows.Controls.UserControl

    Public Iterator Function GetNodesBreadthFirst() As IEnumerable(Of TreeNode)
        ' The queue starts with the top-level nodes, so a root A with children B and C, and D
        ' under B, yields A, B, C, D.
        Dim queue As New Queue(Of TreeNode)(SfTreeGrid.View.Nodes)
        While queue.Count > 0
            Dim node As TreeNode = queue.Dequeue()
            Yield node
            For Each child As TreeNode In node.ChildNodes
                queue.Enqueue(child)
            Next
        End While
    End Function

    Public Iterator Function GetAncestors(node As TreeNode) As IEnumerable(Of TreeNode)
        Dim parent As TreeNode = node.ParentNode
        While parent IsNot Nothing
            Yield parent
            parent = parent.ParentNode
        End While
    End Function

End Class
