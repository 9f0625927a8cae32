' Walks the tree of item presenters held in _items, either breadth-first with a queue or
' depth-first with a stack, and can pair each item with its parent and depth.
' EnumerateItemAndParents builds on the breadth-first walk to climb from one item to the top
' level. All methods are lazy iterators, so the tree is read only as results are consumed.
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class TableViewGridPresenter
        Inherits PresenterBase
        ''' <summary>
        ''' Enumerates all top level items and child items in all subitems, together with their parents.
        ''' </summary>
        Public Iterator Function EnumerateItemsWithParents() As IEnumerable(Of ParentEnumeratorResult)
            ' Top-level items get Level 0 and no Parent, and children get their parent's level
            ' plus one. For a top item A with children B and C, where B has child D, the order is
            ' A at 0, B and C at 1, then D at 2.
            Dim results = _items.Select(Function(i) New ParentEnumeratorResult() With {.Child = i, .Level = 0})
            Dim q = New Queue(Of ParentEnumeratorResult)(results)
            While q.Count > 0
                Dim result As ParentEnumeratorResult = q.Dequeue()
                Yield result
                For Each c In result.Child.Children
                    q.Enqueue(New ParentEnumeratorResult() With {.Parent = result.Child, .Child = c, .Level = result.Level + 1})
                Next
            End While
        End Function

        Public Iterator Function EnumerateItemsWithParentsReversed() As IEnumerable(Of ParentEnumeratorResult)
            Dim results = _items.Select(Function(i) New ParentEnumeratorResult() With {.Child = i, .Level = 0})
            ' Building the stack from _items puts the last top-level item on top, so top-level
            ' items come out last to first. Children are pushed in reverse, so each subtree is
            ' still walked depth-first, first child first.
            Dim q = New Stack(Of ParentEnumeratorResult)(results)
            While q.Count > 0
                Dim result As ParentEnumeratorResult = q.Pop()
                Yield result
                For Each c In result.Child.Children.Reverse
                    q.Push(New ParentEnumeratorResult() With {.Parent = result.Child, .Child = c, .Level = result.Level + 1})
                Next
            End While
        End Function
        ''' <summary>
        ''' Enumerates all top level items and child items in all subitems.
        ''' </summary>
        Public Iterator Function EnumerateItems() As IEnumerable(Of TableViewItemPresenter)
            Dim q = New Queue(Of TableViewItemPresenter)(_items)
            While q.Count > 0
                Dim item = q.Dequeue
                Yield item
                For Each subItem In item.Children
                    q.Enqueue(subItem)
                Next
            End While
        End Function

        Public Iterator Function EnumerateItemsReversed() As IEnumerable(Of TableViewItemPresenter)
            Dim s = New Stack(Of TableViewItemPresenter)(_items)
            While s.Count > 0
                Dim item = s.Pop
                Yield item
                For Each subItem In item.Children.Reverse
                    s.Push(subItem)
                Next
            End While
        End Function

        ''' <summary>
        ''' Enumerates the given item and then its parents up to the top level.
        ''' </summary>
        Public Iterator Function EnumerateItemAndParents(ByVal item As TableViewItemPresenter) As IEnumerable(Of TableViewItemPresenter)
            Dim results = EnumerateItemsWithParents()
            Dim current = item
            Do
                ' results is re-enumerated from the start on each pass, so the whole tree is
                ' walked once per ancestor. The climb stops when a pass finds no match, which
                ' happens after a top-level item because its Parent is Nothing, or at once if item
                ' is not in the tree.
                For Each result In results
                    If result.Child Is current Then
                        Yield current
                        current = result.Parent
                        Continue Do
                    End If
                Next
                Exit Do
            Loop
        End Function
    End Class
End Namespace
