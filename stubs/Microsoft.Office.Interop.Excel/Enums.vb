' Stands in for the enumerations of Microsoft.Office.Interop.Excel that its callers name, with Excel's values.
Namespace Microsoft.Office.Interop.Excel

    Public Enum XlHAlign
        xlHAlignLeft = -4131
    End Enum

    Public Enum XlPattern
        xlPatternSolid = 1
    End Enum

    Public Enum XlBordersIndex
        xlEdgeBottom = 9
    End Enum

    Public Enum XlReferenceStyle
        xlA1 = 1
    End Enum

    Public Enum XlBuiltInDialog
        xlDialogSaveAs = 5
    End Enum

End Namespace
