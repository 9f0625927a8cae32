Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Controls
Imports SolbeLia.Library.Settings

Namespace SolbeLia.ObveVik
    Partial Public MustInherit Class TableViewGridPresenter
        Inherits Library.PresenterBase


#Region "Breadth-First Traversal"

        ''' <summary>
        ''' Enumeration of all of the items in this grid, including those in the groups' sub
        ''' levels, in breadth-first order.
        ''' </summary>
        Public Iterator Function EnumerateItems() As IEnumerable(Of TableViewItemPresenter)
            ' Each item is yielded before its children are queued, so a whole level is listed
            ' before the next one.
            Dim items = New Queue(Of TableViewItemPresenter)(_items)

            While items.Count > 0
                Dim item = items.Dequeue()

                Yield item

                For Each child In item.Children
                    items.Enqueue(child)
                Next
            End While
        End Function

#End Region

#Region "Reverse Depth-First Traversal"

        ''' <summary>
        ''' Enumeration of all of the items in this grid, including those in the groups' sub
        ''' levels, in depth-first reversed order.
        ''' </summary>
        Public Iterator Function EnumerateItemsInReverseOrder() As IEnumerable(Of TableViewItemPresenter)
            ' The stack constructor pushes in sequence order, so reversing first puts the first
            ' item on top and items come out in their listed order, each followed by its subtree.
            Dim items = New Stack(Of TableViewItemPresenter)(_items.Reverse())

            While items.Count > 0
                Dim item = items.Pop()

                Yield item

                ' Reversed for the same reason, so the first child is popped next.
                For Each child In item.Children.Reverse()
                    items.Push(child)
                Next
            End While
        End Function

#End Region

#Region "Depth-First Traversal"

        Public Structure ParentEnumeratorResult
            Public Property Child As TableViewItemPresenter
            Public Property Parent As TableViewItemPresenter
            Public Property Level As Integer
        End Structure

        ''' <summary>
        ''' Recursively enumerates all children of this collection together with their parents.
        ''' </summary>
        Public Iterator Function EnumerateItemsWithParents() As IEnumerable(Of ParentEnumeratorResult)
            ' The queue makes this breadth-first. Top-level rows get no parent and level 0, e.g. A
            ' containing B containing C gives (A, Nothing, 0), (B, A, 1), (C, B, 2).
            Dim items = New Queue(Of ParentEnumeratorResult)(
                From i In _items
                Select New ParentEnumeratorResult With {.Parent = Nothing, .Child = i, .Level = 0}
            )

            While items.Count > 0
                Dim item = items.Dequeue()

                Yield item

                For Each child In item.Child.Children
                    items.Enqueue(New ParentEnumeratorResult With {.Parent = item.Child, .Child = child, .Level = item.Level + 1})
                Next
            End While
        End Function


        ''' <summary>
        ''' Recursively enumerates all children of this collection in reverse order.
        ''' </summary>
        Public Iterator Function EnumerateItemsWithParentsInReverseOrder() As IEnumerable(Of ParentEnumeratorResult)
            Dim items = New Stack(Of ParentEnumeratorResult)(
                (From i In _items
                 Select New ParentEnumeratorResult With {.Parent = Nothing, .Child = i, .Level = 0}).Reverse()
            )

            While items.Count > 0
                Dim item = items.Pop()

                Yield item

                For Each child In item.Child.Children.Reverse()
                    items.Push(New ParentEnumeratorResult With {.Parent = item.Child, .Child = child, .Level = item.Level + 1})
                Next
            End While
        End Function

        ''' <summary>
        ''' Enumeration of the specified item and all of its ancestors.
        ''' </summary>
        Public Iterator Function FindParent(parent As TableViewItemPresenter) As IEnumerable(Of TableViewItemPresenter)
            Dim items = EnumerateItemsWithParents()
            Dim currentParent = parent

            While True
                ' Each pass restarts the enumeration, so a chain d deep costs d scans. The first
                ' matching row wins.
                For Each item In items
                    If item.Child Is currentParent Then
                        Yield currentParent
                        currentParent = item.Parent
                        Continue While
                    End If
                Next

                ' Reached when no row has the current item as child, after a top-level item or at
                ' once for an item not in the grid.
                Exit While
            End While
        End Function

#End Region

    End Class
End Namespace
