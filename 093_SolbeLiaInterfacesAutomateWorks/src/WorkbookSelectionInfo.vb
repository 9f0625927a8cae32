''' <summary>
''' Describes the selected cells of a workbook: the worksheet, the address and the position and
''' size of the selection.
''' </summary>
Public Class WorkbookSelectionInfo

    Public Property WorksheetName As String
    Public Property Address As String
    Public Property Row As Integer
    Public Property Column As Integer
    Public Property Rows As Integer
    Public Property Columns As Integer

End Class
