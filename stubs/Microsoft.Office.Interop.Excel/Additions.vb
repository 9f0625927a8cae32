' Stands in for the members of Excel's interop (Microsoft.Office.Interop.Excel) that AutomateWorks' core (079) uses: calculation, directions, selection events, cells and ranges.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlCalculation
        xlCalculationAutomatic = -4105
        xlCalculationManual = -4135
    End Enum

    Public Enum XlDirection
        xlUp = -4162
        xlDown = -4121
        xlToLeft = -4159
        xlToRight = -4161
    End Enum

    Public Delegate Sub AppEvents_SheetSelectionChangeEventHandler(Sh As Object, Target As Range)
    Public Delegate Sub WorkbookEvents_SheetSelectionChangeEventHandler(Sh As Object, Target As Range)

    Public Interface _Workbook
        Sub Activate()
    End Interface

    Public Interface _Worksheet
        ReadOnly Property Name As String
        Sub Activate()
    End Interface

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class COMAddIn
        Public Property Connect As Boolean
    End Class

    Public Class COMAddIns
        Public Function Item(Index As Object) As COMAddIn
            Return Nothing
        End Function
    End Class

    Partial Public Class Application
        Public Event SheetSelectionChange As AppEvents_SheetSelectionChangeEventHandler
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
        Public ReadOnly Property COMAddIns As New COMAddIns()
        Public ReadOnly Property Hwnd As Integer
        Public ReadOnly Property RanMacros As New List(Of String)
        Public Function Run(Macro As Object, Optional Arg1 As Object = Nothing) As Object
            RanMacros.Add(CStr(Macro))
            Return Nothing
        End Function
    End Class

    Partial Public Class Workbook
        Implements _Workbook
        Public Event SheetSelectionChange As WorkbookEvents_SheetSelectionChangeEventHandler
        Public ReadOnly Property [Path] As String
            Get
                If _fullName Is Nothing Then Return String.Empty
                Return System.IO.Path.GetDirectoryName(_fullName)
            End Get
        End Property
        Private Sub ActivateWorkbook() Implements _Workbook.Activate
            Activate()
        End Sub
    End Class

    Partial Public Class Worksheet
        Implements _Worksheet
        Public Property EnableCalculation As Boolean = True
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, {New Area(1, 1, MaxRow, MaxColumn)}, RangeKind.Cells)
            End Get
        End Property
        Public ReadOnly Property Range(Cell1 As Object, Cell2 As Object) As Range
            Get
                Dim a = DirectCast(Cell1, Range)
                Dim b = DirectCast(Cell2, Range)
                Return New Range(Me, {New Area(a.Row, a.Column, b.Row, b.Column)}, RangeKind.Cells)
            End Get
        End Property
        Private Sub ActivateWorksheet() Implements _Worksheet.Activate
            Activate()
        End Sub
        Private ReadOnly Property WorksheetName As String Implements _Worksheet.Name
            Get
                Return Name
            End Get
        End Property
    End Class

    Partial Public Class Range
        Implements IEnumerable
        Public ReadOnly Property AddressLocal(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1) As String
            Get
                Return Address
            End Get
        End Property
        Public ReadOnly Property Offset(Optional RowOffset As Object = Nothing, Optional ColumnOffset As Object = Nothing) As Range
            Get
                Dim dr = If(RowOffset Is Nothing, 0, CInt(RowOffset))
                Dim dc = If(ColumnOffset Is Nothing, 0, CInt(ColumnOffset))
                Dim a = _areas(0)
                Return New Range(_sheet, {New Area(a.Row1 + dr, a.Column1 + dc, a.Row2 + dr, a.Column2 + dc)}, RangeKind.Cells)
            End Get
        End Property
        Public ReadOnly Property [End](Direction As XlDirection) As Range
            Get
                Dim a = _areas(0)
                Dim r = a.Row1, c = a.Column1
                Dim dr = 0, dc = 0
                Select Case Direction
                    Case XlDirection.xlUp : dr = -1
                    Case XlDirection.xlDown : dr = 1
                    Case XlDirection.xlToLeft : dc = -1
                    Case XlDirection.xlToRight : dc = 1
                End Select
                While r + dr >= 1 AndAlso c + dc >= 1 AndAlso _sheet.CellAt(r + dr, c + dc, False) IsNot Nothing AndAlso _sheet.CellAt(r + dr, c + dc, False).Value IsNot Nothing
                    r += dr : c += dc
                End While
                Return New Range(_sheet, {New Area(r, c, r, c)}, RangeKind.Cells)
            End Get
        End Property
        Public Function Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing) As Object
            Return True
        End Function
        Public Function ClearContents() As Object
            Value = Nothing
            Return True
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim items As New List(Of Range)
            For Each a In _areas
                For r = a.Row1 To a.Row2
                    For c = a.Column1 To a.Column2
                        items.Add(New Range(_sheet, {New Area(r, c, r, c)}, RangeKind.Cells))
                    Next
                Next
            Next
            Return items.GetEnumerator()
        End Function
    End Class

    Partial Public Class Names
        Implements IEnumerable
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.ToArray().GetEnumerator()
        End Function
    End Class

End Namespace
