Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The table view of the properties of the active document and its components: one tab per
    ''' item table of the mode, each filled from the row of the mode's selected item.
    ''' </summary>
    Public Class PropertiesTableViewPresenter
        Inherits TableViewPresenter

        Friend Sub New(parent As DocumentManagerModePresenter)
            MyBase.New(parent)
            Dim mode = parent.Mode
            If mode.ModeSection Is Nothing Then Return
            For Each table In mode.ModeSection.FindChildren(Of ItemTableSection)()
                Dim rootRow = Function() mode.SelectedItem?.BomRow
                Dim grid As ItemGridPresenter = If(table.UpdateTableActivity Is Nothing,
                                                   New HardCodedItemGridPresenter(mode, table, rootRow),
                                                   New ActivityBasedItemGridPresenter(mode, table, rootRow))
                Tabs.Add(New ItemTabPresenter(Me, table, grid))
            Next
            ActiveTab = Tabs.FirstOrDefault()
        End Sub

    End Class

End Namespace
