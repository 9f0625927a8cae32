' Offers two lazy walks over the tree grid: every node in breadth-first order, and the chain of
' parents above one node.
Imports SolbeLia.Interfaces.Application
Imports Syncfusion.UI.Xaml.TreeGrid

<Theme("Dark")>
<Theme("Light")>
Partial Public Class TableViewGridView2
    Inherits System.Windows.Controls.UserControl

    Public Iterator Function GetNodesBreadthFirst() As IEnumerable(Of TreeNode)
        Dim queue As New Queue(Of TreeNode)(SfTreeGrid.View.Nodes)
        While queue.Count > 0
            Dim node As TreeNode = queue.Dequeue()
            Yield node
            ' Children join the back of the queue, so each level is fully yielded before the next
            ' one begins.
            For Each child As TreeNode In node.ChildNodes
                queue.Enqueue(child)
            Next
        End While
    End Function

    Public Iterator Function GetAncestors(node As TreeNode) As IEnumerable(Of TreeNode)
        ' Starting at the parent leaves out the node itself, and a top-level node yields nothing.
        Dim parent As TreeNode = node.ParentNode
        While parent IsNot Nothing
            Yield parent
            parent = parent.ParentNode
        End While
    End Function

End Class
