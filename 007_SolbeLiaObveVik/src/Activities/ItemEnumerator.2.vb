' Lazily walks every root item that _grid resolves and flattens each root's GetItems sequence,
' started with no parent, into one stream. Each result pairs an item with its parent and a
' ResultType category. Because GetAllItems is an iterator, the roots are resolved only when
' enumeration starts, and again on every new enumeration.
Namespace SolbeLia.ObveVik.Activities

    Partial Public Class ItemEnumerator

        Public Structure ItemEnumeratorResult

            Friend Sub New(type As ResultType, item As Item, parent As Item)
                _item = item
                _parent = parent
                _Type = type
            End Sub

            Public ReadOnly Property Type As ResultType
            Public ReadOnly Property Parent As Item
            Public ReadOnly Property Item As Item

            Public Enum ResultType
                FinalAssemblies
                FinalParts
                Variants
                VariantItemLibraries
                VariantItems
                ResolvedWeldments
                ReferencedItems
                Items
            End Enum

        End Structure

        Public Iterator Function GetAllItems() As IEnumerable(Of ItemEnumeratorResult)
            Dim rootItems = _grid.ResolveRootItems()
            For Each rootItem In rootItems
                For Each result In GetItems(rootItem, Nothing)
                    Yield result
                Next
            Next
        End Function

    End Class

End Namespace
