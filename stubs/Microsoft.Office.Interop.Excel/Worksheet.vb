' Stands in for Microsoft.Office.Interop.Excel.Worksheet and its form drop-downs (DropDowns, DropDown). A sheet holds
' its cells, the column widths and the formats the code sets on its ranges, its drop-downs and its selection.
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Partial Public Class Worksheet

        Friend Const MaxRow As Integer = 1048576
        Friend Const MaxColumn As Integer = 16384

        Private ReadOnly _workbook As Workbook
        Private _name As String
        Private ReadOnly _cells As New Dictionary(Of Long, Cell)
        Private ReadOnly _columnWidths As New Dictionary(Of Integer, Double)
        Private ReadOnly _formats As New Dictionary(Of String, RangeFormat)
        Private ReadOnly _dropDowns As DropDowns
        Private _selection As Object

        Friend Sub New(workbook As Workbook, name As String)
            _workbook = workbook
            _name = name
            _dropDowns = New DropDowns(Me)
        End Sub

        Public ReadOnly Property Parent As Workbook
            Get
                Return _workbook
            End Get
        End Property

        ''' <summary>A name used by another sheet (any case), empty, longer than 31 or holding : \ / ? * [ ] is a COM error.</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                Dim taken = _workbook.Worksheets.Cast(Of Worksheet)().Any(Function(s) s IsNot Me AndAlso String.Equals(s.Name, value, StringComparison.OrdinalIgnoreCase))
                If String.IsNullOrEmpty(value) OrElse value.Length > 31 OrElse value.IndexOfAny(":\/?*[]".ToCharArray()) >= 0 OrElse taken Then
                    Throw New COMException("That name is already taken or is not valid.", &H800A03EC)
                End If
                _name = value
            End Set
        End Property

        ''' <summary>An A1 address ("B2", "A1:C3", "A:A", "1:1", "A1:A5,C1") or a defined name.</summary>
        Public ReadOnly Property Range(Cell1 As Object) As Range
            Get
                Dim text = CStr(Cell1)
                Dim areas = AddressParser.Parse(text, _name)
                If areas Is Nothing Then
                    Dim definedName = _workbook.Names.Items.FirstOrDefault(Function(n) String.Equals(n.Name, text, StringComparison.OrdinalIgnoreCase))
                    If definedName Is Nothing OrElse definedName.RefersToRange.Worksheet IsNot Me Then
                        Throw New COMException(String.Format("Range '{0}' is not valid.", text), &H800A03EC)
                    End If
                    Return definedName.RefersToRange
                End If
                Return New Range(Me, areas, RangeKind.Cells)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, {New Area(1, 1, MaxRow, MaxColumn)}, RangeKind.Columns)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, {New Area(1, 1, MaxRow, MaxColumn)}, RangeKind.Rows)
            End Get
        End Property

        ''' <summary>The sheet's drop-downs, or the one at the 1-based Index.</summary>
        Public Function DropDowns(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return _dropDowns
            Return _dropDowns.Item(CInt(Index))
        End Function

        Public Sub [Select]()
            _workbook.SetActiveSheet(Me)
        End Sub

        Public Sub Activate()
            _workbook.SetActiveSheet(Me)
        End Sub

        ''' <summary>A1 until the code selects something else on the sheet.</summary>
        Friend Property Selection As Object
            Get
                If _selection Is Nothing Then _selection = Range("A1")
                Return _selection
            End Get
            Set(value As Object)
                _selection = value
            End Set
        End Property

        Friend ReadOnly Property CellStore As Dictionary(Of Long, Cell)
            Get
                Return _cells
            End Get
        End Property

        Friend Function CellAt(row As Integer, column As Integer, create As Boolean) As Cell
            Dim key = CLng(row) * (MaxColumn + 1) + column
            Dim cell As Cell = Nothing
            If Not _cells.TryGetValue(key, cell) AndAlso create Then
                cell = New Cell(row, column)
                _cells.Add(key, cell)
            End If
            Return cell
        End Function

        Friend Property ColumnWidth(column As Integer) As Double
            Get
                Dim width As Double
                If _columnWidths.TryGetValue(column, width) Then Return width
                Return 8.43
            End Get
            Set(value As Double)
                _columnWidths(column) = value
            End Set
        End Property

        Friend Function FormatOf(address As String) As RangeFormat
            Dim format As RangeFormat = Nothing
            If Not _formats.TryGetValue(address, format) Then
                format = New RangeFormat()
                _formats.Add(address, format)
            End If
            Return format
        End Function

    End Class

    ''' <summary>One cell: the value it holds and, where one was entered, its formula (the stand-in doesn't calculate).</summary>
    Friend Class Cell
        Public ReadOnly Row As Integer
        Public ReadOnly Column As Integer
        Public Value As Object
        Public Formula As String

        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub
    End Class

    Public Class DropDowns

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _items As New List(Of DropDown)

        Friend Sub New(sheet As Worksheet)
            _sheet = sheet
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Public Function Item(Index As Integer) As DropDown
            Return _items(Index - 1)
        End Function

        Public Function Add(Left As Double, Top As Double, Width As Double, Height As Double) As DropDown
            Dim dropDown As New DropDown(_sheet, "Drop Down " & (_items.Count + 1)) With {
                .Left = Left, .Top = Top, .Width = Width, .Height = Height}
            _items.Add(dropDown)
            Return dropDown
        End Function

    End Class

    ''' <summary>A form drop-down: its place, the cells that fill its list and the cell it writes its choice to.</summary>
    Public Class DropDown

        Private ReadOnly _sheet As Worksheet

        Friend Sub New(sheet As Worksheet, name As String)
            _sheet = sheet
            Me.Name = name
        End Sub

        Public Property Name As String
        Public Property Left As Double
        Public Property Top As Double
        Public Property Width As Double
        Public Property Height As Double
        Public Property ListFillRange As String
        Public Property LinkedCell As String
        Public Property Display3DShading As Boolean

        Public Sub [Select]()
            _sheet.Activate()
            _sheet.Selection = Me
        End Sub

    End Class

End Namespace
