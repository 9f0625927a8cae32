Partial Public Class Workbook

    Private Sub AddHandlers()
        AddHandler _workbook.SheetCalculate, AddressOf _workbook_SheetCalculate
        AddHandler _workbook.SheetChange, AddressOf _workbook_SheetChange
    End Sub

    Private Sub RemoveHanlders()
        RemoveHandler _workbook.SheetCalculate, AddressOf _workbook_SheetCalculate
        RemoveHandler _workbook.SheetChange, AddressOf _workbook_SheetChange
    End Sub

End Class
