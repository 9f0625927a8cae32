Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class DocumentManagerMode

        Private _dummyItemGrid As ItemGridPresenter

        ''' <summary>
        ''' The selection manager that follows the user's selection in the CAD document for this
        ''' mode; Nothing while none is attached. Editors switch it off while they take the
        ''' selection themselves.
        ''' </summary>
        Public Property SelectionManager As Interfaces.Cad.ISelectionManager

        ''' <summary>
        ''' Adds the item to the selection; notify tells the presenter the selection changed.
        ''' </summary>
        Friend Sub AddSelection(item As Item, notify As Boolean)
            If item Is Nothing OrElse _selections.Contains(item) Then Return
            _selections.Add(item)
            If notify Then Presenter?.UpdateUserInterface(item)
        End Sub

        Friend Sub RemoveSelection(item As Item, notify As Boolean)
            If Not _selections.Remove(item) Then Return
            If notify Then Presenter?.UpdateUserInterface()
        End Sub

        ''' <summary>
        ''' The row of the active document in its active configuration; Nothing without one.
        ''' </summary>
        Public Function GetActiveDocumentRow() As BomRow
            Dim active = ActiveDocument
            If active Is Nothing Then Return Nothing
            Return New BomRow(Me, DocumentReferences.GetReference(active.FullPath, active.ConfigurationName, Nothing, True))
        End Function

        ''' <summary>
        ''' Selects the components selected in the active document, as items under the item of the
        ''' active document.
        ''' </summary>
        Friend Sub SelectActiveDocumentComponents()
            Dim rootRow = GetActiveDocumentRow()
            If rootRow Is Nothing Then Return
            Dim root As New Item(Nothing, rootRow.Key, rootRow)
            For Each info In ActiveDocument.Document.CreateSelectionManager(Interfaces.Cad.SelectionType.Component).Selections
                Dim reference = DocumentReferences.GetReference(info.ComponentFileName, info.ReferencedConfiguration, Nothing, True)
                Dim row As New BomRow(rootRow, reference, 0, False, False, False, False, info.ComponentReference)
                AddSelection(New Item(Nothing, Nothing, row, Nothing, Nothing, info, root), False)
            Next
        End Sub

        ''' <summary>
        ''' The grid of the table view tab that shows the item table with the id.
        ''' </summary>
        Public Function GetItemTable(itemTableRef As String) As ItemGridPresenter
            If Presenter Is Nothing OrElse Presenter.TableViewPresenter Is Nothing Then Return Nothing
            Return Presenter.TableViewPresenter.Tabs.
                Where(Function(t) t.SectionId = itemTableRef).
                Select(Function(t) TryCast(t.ContentPresenter, ItemGridPresenter)).
                FirstOrDefault(Function(g) g IsNot Nothing)
        End Function

        ''' <summary>
        ''' An item grid of no table, for the activities that run where the mode shows none.
        ''' </summary>
        Public Function DummyItemGrid() As ItemGridPresenter
            If _dummyItemGrid Is Nothing Then _dummyItemGrid = New ItemGridPresenter(Me)
            Return _dummyItemGrid
        End Function

    End Class

End Namespace
