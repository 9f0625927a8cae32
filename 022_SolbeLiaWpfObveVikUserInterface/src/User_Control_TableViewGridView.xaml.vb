' Holds selection state and events for a tree-grid view, plus two lazy node walkers. One walker
' visits every node of the grid's view level by level, and the other climbs from a node through
' its ancestors. The index fields start at -1 and the record and node fields start as Nothing.
Imports SolbeLia.ObveVik.Profile

Imports System.Runtime.InteropServices

Partial Public Class TableViewGridView

#Region "Local Variable"

    Private _lastSelectedIndex As Integer = -1
    Private _currentSelectedIndex As Integer = -1
    Private _previousSelectedIndex As Integer = -1
    Private _lastFountSearchData As FailureData = Nothing
    Private _selectedGridRecord As FailureData = Nothing

    Private _lastSelectedNode As Syncfusion.UI.Xaml.TreeGrid.TreeNode = Nothing

#End Region

#Region "Events & Delegates"

    Public Event No_Selection
    Public Event Previous_Selection(ByVal Index As Integer, ByVal Count As Integer)
    Public Event Next_Selection(ByVal Index As Integer, ByVal Count As Integer)
    Public Event GoToInCladding()
    Public Event CommandSelectionFinished()
    Public Event Row_View()
    Public Event Drawing_View()

#End Region

#Region "Node Enumeration"

    Private Iterator Function GetAllNodes() As IEnumerable(Of Syncfusion.UI.Xaml.TreeGrid.TreeNode)
        ' Seeding the queue with the root nodes and enqueueing children only after yielding the
        ' parent gives breadth-first order: with roots A and B and A's child A1, the sequence is
        ' A, B, A1.
        Dim nodeQueue As New Queue(Of Syncfusion.UI.Xaml.TreeGrid.TreeNode)(SfTreeGrid.View.Nodes)
        While nodeQueue.Count > 0
            Dim currentNode As Syncfusion.UI.Xaml.TreeGrid.TreeNode = nodeQueue.Dequeue()
            Yield currentNode
            For Each childNode As Syncfusion.UI.Xaml.TreeGrid.TreeNode In currentNode.ChildNodes
                nodeQueue.Enqueue(childNode)
            Next
        End While
    End Function

    Private Iterator Function GetParentNodes(ByVal node As Syncfusion.UI.Xaml.TreeGrid.TreeNode) As IEnumerable(Of Syncfusion.UI.Xaml.TreeGrid.TreeNode)
        ' Starting at the parent means the node itself is never yielded, so a root node yields
        ' nothing; ancestors come nearest first, ending at the root.
        Dim parentNode As Syncfusion.UI.Xaml.TreeGrid.TreeNode = node.ParentNode
        While parentNode IsNot Nothing
            Yield parentNode
            parentNode = parentNode.ParentNode
        End While
    End Function

#End Region

End Class
