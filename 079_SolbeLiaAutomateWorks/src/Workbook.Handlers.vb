Imports Microsoft.Office.Interop.Excel

Partial Public Class Workbook

    ''' <summary>
    ''' The native workbook the ranges of this workbook are read from.
    ''' </summary>
    Friend ReadOnly Property NativeWorkbook As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return _workbook
        End Get
    End Property

    Private Sub AddHandlers()
        AddHandler _workbook.SheetCalculate, AddressOf _workbook_SheetCalculate
        AddHandler _workbook.SheetChange, AddressOf _workbook_SheetChange
        AddHandler _workbook.SheetSelectionChange, AddressOf _workbook_SheetSelectionChange
    End Sub

    Private Sub RemoveHanlders()
        RemoveHandler _workbook.SheetCalculate, AddressOf _workbook_SheetCalculate
        RemoveHandler _workbook.SheetChange, AddressOf _workbook_SheetChange
        RemoveHandler _workbook.SheetSelectionChange, AddressOf _workbook_SheetSelectionChange
    End Sub

End Class
