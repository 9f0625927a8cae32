' Stands in for Microsoft.Office.Interop.Excel.Range and the objects a range hands out (Areas, Interior, Font,
' Borders, Border, Style). A range is a set of rectangular areas on one sheet; its cells hold the values and formulas
' the code writes, and its formats hold what the code sets on it.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    Friend Enum RangeKind
        Cells
        Rows
        Columns
    End Enum

    Friend Structure Area
        Public ReadOnly Row1 As Integer
        Public ReadOnly Column1 As Integer
        Public ReadOnly Row2 As Integer
        Public ReadOnly Column2 As Integer

        Public Sub New(row1 As Integer, column1 As Integer, row2 As Integer, column2 As Integer)
            Me.Row1 = Math.Min(row1, row2)
            Me.Column1 = Math.Min(column1, column2)
            Me.Row2 = Math.Max(row1, row2)
            Me.Column2 = Math.Max(column1, column2)
        End Sub

        Public ReadOnly Property RowCount As Integer
            Get
                Return Row2 - Row1 + 1
            End Get
        End Property

        Public ReadOnly Property ColumnCount As Integer
            Get
                Return Column2 - Column1 + 1
            End Get
        End Property
    End Structure

    ''' <summary>Reads and writes A1 addresses.</summary>
    Friend Module AddressParser

        Private ReadOnly ReferencePattern As New Regex("^\$?([A-Za-z]{1,3})?\$?([0-9]{1,7})?$")

        ''' <summary>Nothing when the text is no A1 address of this sheet.</summary>
        Public Function Parse(text As String, sheetName As String) As Area()
            If String.IsNullOrWhiteSpace(text) Then Return Nothing
            Dim result As New List(Of Area)
            For Each part In text.Split(","c)
                Dim address = part.Trim()
                Dim bang = address.LastIndexOf("!"c)
                If bang >= 0 Then
                    If Not String.Equals(address.Substring(0, bang).Trim("'"c), sheetName, StringComparison.OrdinalIgnoreCase) Then Return Nothing
                    address = address.Substring(bang + 1)
                End If
                Dim ends = address.Split(":"c)
                If ends.Length > 2 Then Return Nothing
                Dim first = ReferencePattern.Match(ends(0))
                Dim last = ReferencePattern.Match(ends(ends.Length - 1))
                If Not first.Success OrElse Not last.Success Then Return Nothing
                Dim c1 = ColumnNumber(first.Groups(1).Value), r1 = RowNumber(first.Groups(2).Value)
                Dim c2 = ColumnNumber(last.Groups(1).Value), r2 = RowNumber(last.Groups(2).Value)
                If ends.Length = 1 AndAlso (c1 = 0 OrElse r1 = 0) Then Return Nothing
                If (c1 = 0) <> (c2 = 0) OrElse (r1 = 0) <> (r2 = 0) OrElse (c1 = 0 AndAlso r1 = 0) Then Return Nothing
                If c1 = 0 Then
                    c1 = 1 : c2 = Worksheet.MaxColumn
                End If
                If r1 = 0 Then
                    r1 = 1 : r2 = Worksheet.MaxRow
                End If
                If c1 < 0 OrElse c2 < 0 OrElse r1 < 0 OrElse r2 < 0 Then Return Nothing
                result.Add(New Area(r1, c1, r2, c2))
            Next
            Return result.ToArray()
        End Function

        Private Function ColumnNumber(letters As String) As Integer
            Dim n = 0
            For Each ch In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - AscW("A"c) + 1)
            Next
            Return If(n > Worksheet.MaxColumn, -1, n)
        End Function

        Private Function RowNumber(digits As String) As Integer
            If digits.Length = 0 Then Return 0
            Dim n = Integer.Parse(digits, CultureInfo.InvariantCulture)
            Return If(n < 1 OrElse n > Worksheet.MaxRow, -1, n)
        End Function

        Public Function ColumnLetters(column As Integer) As String
            Dim letters = String.Empty
            While column > 0
                Dim m = (column - 1) Mod 26
                letters = ChrW(AscW("A"c) + m) & letters
                column = (column - 1) \ 26
            End While
            Return letters
        End Function

        ''' <summary>Absolute A1 form: $B$2, $A$1:$C$3, $A:$A, $1:$1.</summary>
        Public Function Format(area As Area) As String
            If area.Row1 = 1 AndAlso area.Row2 = Worksheet.MaxRow Then
                Return String.Format("${0}:${1}", ColumnLetters(area.Column1), ColumnLetters(area.Column2))
            End If
            If area.Column1 = 1 AndAlso area.Column2 = Worksheet.MaxColumn Then
                Return String.Format("${0}:${1}", area.Row1, area.Row2)
            End If
            Dim topLeft = String.Format("${0}${1}", ColumnLetters(area.Column1), area.Row1)
            If area.RowCount = 1 AndAlso area.ColumnCount = 1 Then Return topLeft
            Return String.Format("{0}:${1}${2}", topLeft, ColumnLetters(area.Column2), area.Row2)
        End Function

    End Module

    Partial Public Class Range

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _areas As Area()
        Private ReadOnly _kind As RangeKind

        Friend Sub New(sheet As Worksheet, areas As Area(), kind As RangeKind)
            _sheet = sheet
            _areas = areas
            _kind = kind
        End Sub

        Private ReadOnly Property First As Area
            Get
                Return _areas(0)
            End Get
        End Property

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return _sheet
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing, Optional ReferenceStyle As XlReferenceStyle = XlReferenceStyle.xlA1) As String
            Get
                Return String.Join(",", _areas.Select(AddressOf AddressParser.Format))
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return First.Row1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return First.Column1
            End Get
        End Property

        ''' <summary>Cells in all areas, or the rows or columns of the first area for Rows and Columns.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Select Case _kind
                    Case RangeKind.Rows
                        Return First.RowCount
                    Case RangeKind.Columns
                        Return First.ColumnCount
                    Case Else
                        Return CInt(Math.Min(Integer.MaxValue, _areas.Sum(Function(a) CLng(a.RowCount) * a.ColumnCount)))
                End Select
            End Get
        End Property

        ''' <summary>
        ''' For Rows and Columns, the RowIndex-th row or column; otherwise the cell at RowIndex, ColumnIndex counted from
        ''' the top left, or the RowIndex-th cell row by row when ColumnIndex is left out.
        ''' </summary>
        Default Public ReadOnly Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Dim i As Integer = CInt(RowIndex)
                Dim a = First
                Select Case _kind
                    Case RangeKind.Rows
                        Return New Range(_sheet, {New Area(a.Row1 + i - 1, a.Column1, a.Row1 + i - 1, a.Column2)}, RangeKind.Cells)
                    Case RangeKind.Columns
                        Return New Range(_sheet, {New Area(a.Row1, a.Column1 + i - 1, a.Row2, a.Column1 + i - 1)}, RangeKind.Cells)
                End Select
                Dim row, column As Integer
                If ColumnIndex Is Nothing Then
                    row = a.Row1 + (i - 1) \ a.ColumnCount
                    column = a.Column1 + (i - 1) Mod a.ColumnCount
                Else
                    row = a.Row1 + i - 1
                    column = a.Column1 + CInt(ColumnIndex) - 1
                End If
                Return New Range(_sheet, {New Area(row, column, row, column)}, RangeKind.Cells)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(_sheet, _areas, RangeKind.Cells)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(_sheet, _areas, RangeKind.Rows)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(_sheet, _areas, RangeKind.Columns)
            End Get
        End Property

        Public ReadOnly Property Areas As Areas
            Get
                Return New Areas(_areas.Select(Function(a) New Range(_sheet, {a}, RangeKind.Cells)).ToList())
            End Get
        End Property

        ''' <summary>An address relative to the top left cell of this range.</summary>
        Public ReadOnly Property Range(Cell1 As Object) As Range
            Get
                Dim relative = AddressParser.Parse(CStr(Cell1), _sheet.Name)
                If relative Is Nothing Then Throw New COMException(String.Format("Range '{0}' is not valid.", Cell1), &H800A03EC)
                Dim a = First
                Dim shifted = relative.Select(Function(r) New Area(
                    Math.Min(r.Row1 + a.Row1 - 1, Worksheet.MaxRow), Math.Min(r.Column1 + a.Column1 - 1, Worksheet.MaxColumn),
                    Math.Min(r.Row2 + a.Row1 - 1, Worksheet.MaxRow), Math.Min(r.Column2 + a.Column1 - 1, Worksheet.MaxColumn))).ToArray()
                Return New Range(_sheet, shifted, RangeKind.Cells)
            End Get
        End Property

        Private Iterator Function CellPositions() As IEnumerable(Of Tuple(Of Integer, Integer))
            For Each a In _areas
                For r = a.Row1 To a.Row2
                    For c = a.Column1 To a.Column2
                        Yield Tuple.Create(r, c)
                    Next
                Next
            Next
        End Function

        ''' <summary>One cell's value, or a 1-based two-dimensional array over the first area; Nothing for an empty cell.</summary>
        Public Property Value As Object
            Get
                Dim a = First
                If a.RowCount = 1 AndAlso a.ColumnCount = 1 Then
                    Dim cell = _sheet.CellAt(a.Row1, a.Column1, False)
                    Return If(cell Is Nothing, Nothing, cell.Value)
                End If
                Dim values = Array.CreateInstance(GetType(Object), {a.RowCount, a.ColumnCount}, {1, 1})
                For r = a.Row1 To a.Row2
                    For c = a.Column1 To a.Column2
                        Dim cell = _sheet.CellAt(r, c, False)
                        If cell IsNot Nothing Then values.SetValue(cell.Value, r - a.Row1 + 1, c - a.Column1 + 1)
                    Next
                Next
                Return values
            End Get
            Set(value As Object)
                Enter(value)
            End Set
        End Property

        ''' <summary>What was entered: the formula, or the value as text.</summary>
        Public Property FormulaR1C1 As Object
            Get
                Dim cell = _sheet.CellAt(First.Row1, First.Column1, False)
                If cell Is Nothing Then Return String.Empty
                If cell.Formula IsNot Nothing Then Return cell.Formula
                Return Convert.ToString(cell.Value, CultureInfo.InvariantCulture)
            End Get
            Set(value As Object)
                Enter(value)
            End Set
        End Property

        Public ReadOnly Property HasFormula As Object
            Get
                Dim cell = _sheet.CellAt(First.Row1, First.Column1, False)
                Return cell IsNot Nothing AndAlso cell.Formula IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' As typed into every cell of the range: text starting with "=" is a formula, numbers and numeric text are
        ''' held as Double, anything else as given. Raises the workbook's SheetChange.
        ''' </summary>
        Private Sub Enter(value As Object)
            Dim values = TryCast(value, Array)
            If values IsNot Nothing AndAlso values.Rank = 2 Then
                Dim a = First
                For r = 0 To Math.Min(a.RowCount, values.GetLength(0)) - 1
                    For c = 0 To Math.Min(a.ColumnCount, values.GetLength(1)) - 1
                        Dim one As New Range(_sheet, {New Area(a.Row1 + r, a.Column1 + c, a.Row1 + r, a.Column1 + c)}, RangeKind.Cells)
                        one.Enter(values.GetValue(r + values.GetLowerBound(0), c + values.GetLowerBound(1)))
                    Next
                Next
                Return
            End If
            Dim formula As String = Nothing
            Dim held As Object = value
            Dim text = TryCast(value, String)
            Dim number As Double
            If text IsNot Nothing Then
                If text.StartsWith("=") Then
                    formula = text
                    held = Nothing
                ElseIf text.Length = 0 Then
                    held = Nothing
                ElseIf Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                    held = number
                End If
            ElseIf value IsNot Nothing AndAlso TypeOf value IsNot Boolean AndAlso TypeOf value IsNot Date AndAlso IsNumeric(value) Then
                held = Convert.ToDouble(value, CultureInfo.InvariantCulture)
            End If
            For Each position In CellPositions()
                Dim cell = _sheet.CellAt(position.Item1, position.Item2, True)
                cell.Value = held
                cell.Formula = formula
            Next
            _sheet.Parent.OnSheetChange(_sheet, Me)
        End Sub

        ''' <summary>The defined name that refers to exactly this range; reading it where there is none is a COM error.</summary>
        Public Property Name As Object
            Get
                Dim found = _sheet.Parent.Names.Items.FirstOrDefault(Function(n) n.RefersToRange.Worksheet Is _sheet AndAlso n.RefersToRange.Address = Address)
                If found Is Nothing Then Throw New COMException("The range has no name.", &H800A03EC)
                Return found
            End Get
            Set(value As Object)
                _sheet.Parent.Names.Add(CStr(value), Me)
            End Set
        End Property

        ''' <summary>The width of the first column; setting it sets every column of the first area.</summary>
        Public Property ColumnWidth As Object
            Get
                Return _sheet.ColumnWidth(First.Column1)
            End Get
            Set(value As Object)
                For c = First.Column1 To First.Column2
                    _sheet.ColumnWidth(c) = CDbl(value)
                Next
            End Set
        End Property

        Public Property HorizontalAlignment As Object
            Get
                Return _sheet.FormatOf(Address).HorizontalAlignment
            End Get
            Set(value As Object)
                _sheet.FormatOf(Address).HorizontalAlignment = value
            End Set
        End Property

        Public ReadOnly Property Style As Object
            Get
                Return _sheet.FormatOf(Address).Style
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return _sheet.FormatOf(Address).Interior
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return _sheet.FormatOf(Address).Font
            End Get
        End Property

        Public ReadOnly Property Borders As Borders
            Get
                Return _sheet.FormatOf(Address).Borders
            End Get
        End Property

        ''' <summary>Activates the sheet and makes this range its selection.</summary>
        Public Function [Select]() As Object
            _sheet.Activate()
            _sheet.Selection = Me
            Return True
        End Function

    End Class

    Public Class Areas

        Private ReadOnly _items As List(Of Range)

        Friend Sub New(items As List(Of Range))
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Range
            Get
                Return _items(Index - 1)
            End Get
        End Property

    End Class

    ''' <summary>The formats set on one range of a sheet.</summary>
    Friend Class RangeFormat
        Public HorizontalAlignment As Object
        Public ReadOnly Style As New Style()
        Public ReadOnly Interior As New Interior()
        Public ReadOnly Font As New Font()
        Public ReadOnly Borders As New Borders()
    End Class

    Public Class Style
        Public Property HorizontalAlignment As Object
    End Class

    Public Class Interior
        Public Property ColorIndex As Object
        Public Property Pattern As Object
    End Class

    Public Class Font
        Public Property Bold As Object
    End Class

    Public Class Border
        Public Property Weight As Object
    End Class

    Public Class Borders

        Private ReadOnly _items As New Dictionary(Of XlBordersIndex, Border)

        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Border
            Get
                Dim border As Border = Nothing
                If Not _items.TryGetValue(Index, border) Then
                    border = New Border()
                    _items.Add(Index, border)
                End If
                Return border
            End Get
        End Property

    End Class

End Namespace
