Partial Public Class ExcelAdapter

    Private Sub AddHandlers()
        AddHandler _excel.WorkbookBeforeClose, AddressOf _excel_WorkbookBeforeClose
        AddHandler _excel.WorkbookBeforeSave, AddressOf _excel_WorkbookBeforeSave
    End Sub

    Private Sub RemoveHandlers()
        RemoveHandler _excel.WorkbookBeforeClose, AddressOf _excel_WorkbookBeforeClose
        RemoveHandler _excel.WorkbookBeforeSave, AddressOf _excel_WorkbookBeforeSave
    End Sub

End Class
