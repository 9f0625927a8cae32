' Contract for one disposable workbook tied to an IDataAdapter. It activates, saves, closes and
' lists named ranges, and it writes rows of values from a start cell. It returns ranges by address
' or by sheet and position and raises events when the selection or file name changes.
Imports System

Public Interface IWorkbook
    Inherits IDisposable

    ReadOnly Property DataAdapter As IDataAdapter
    ReadOnly Property FileName As String
    ReadOnly Property LocalPath As String
    ReadOnly Property WasOpened As Boolean
    Sub Activate()
    Sub Save()
    Sub SaveAs(fileName As String)

    Sub Close()
    Property ScreenUpdating As Boolean
    Function NamedRanges() As IEnumerable(Of NamedRange)
    Sub WriteRows(worksheetName As String, startRow As Integer, startColumn As Integer, rows As List(Of Object()))

    ''' <summary>
    ''' These overloads differ in both input and result. The address overload with a transpose flag
    ''' returns an IRange, while the sheet, row and column overload returns an ISingleCellRange.
    ''' </summary>
    Function GetRange(address As String, transpose As Boolean) As IRange
    Function GetRange(worksheetName As String, row As Integer, column As Integer) As ISingleCellRange
    Function GetMultiRange(worksheetName As String, startRowIndex As Integer, startColumnIndex As Integer, rowCount As Integer, columnCount As Integer) As IMultiCellRange
    Function GetSelectionInfo() As WorkbookSelectionInfo
    Event SelectionChanged As EventHandler(Of WorkbookSelectionChangedEventArgs)
    Event FileNameChanged As EventHandler(Of EventArgs)
    Sub DisableUpdates()
    Sub EnableUpdates()

End Interface
