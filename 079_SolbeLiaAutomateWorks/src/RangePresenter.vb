' Base for presenters that wrap one Excel Interop Range of a Workbook and expose it through
' IRange. The shared Create and CreateMultiRange factories resolve a sheet-qualified address, a
' workbook name, a row and column, or a start cell with counts. They return a SingleCellRange,
' ListRange or MultiCellRange, turning known COM error codes into WorksheetNotFoundException,
' RangeNotFoundException or ConnectionLostException. Instance members move from, insert at,
' rewrite and select the wrapped range, building new presenters on the same parent; subclasses
' supply Contains and the value and calculation hooks.
Imports SolbeLia.Interfaces.AutomateWorks

Friend MustInherit Class RangePresenter
    Inherits ExcelPresenterBase
    Implements SolbeLia.Interfaces.AutomateWorks.IRange

    Private _parent As Workbook
    Private _address As String
    Private _nativeRange As Microsoft.Office.Interop.Excel.Range
    ''' <summary>
    ''' ListRange's NotifyValueUpdated raises no PropertyChanged while this is True.
    ''' </summary>
    Protected _updatingValue As Boolean

    ''' <summary>
    ''' The address argument is stored and then replaced by the worksheet name, an exclamation mark
    ''' and the range's AddressLocal, so Address always follows the native range (e.g. Sheet1!$B$3),
    ''' whatever callers pass. nativeRange must not be Nothing, since its Worksheet is read here.
    ''' </summary>
    Protected Sub New(parent As Workbook, address As String, nativeRange As Microsoft.Office.Interop.Excel.Range)
        Me._parent = parent
        Me._address = address
        Me._nativeRange = nativeRange
        Me._address = String.Format("{0}!{1}", DirectCast(nativeRange.Worksheet, Microsoft.Office.Interop.Excel._Worksheet).Name, nativeRange.AddressLocal)
    End Sub

    Friend ReadOnly Property Parent As Workbook
        Get
            Return Me._parent
        End Get
    End Property

    Friend ReadOnly Property NativeRange As Microsoft.Office.Interop.Excel.Range
        Get
            Return Me._nativeRange
        End Get
    End Property

    Public ReadOnly Property Address As String Implements IRange.Address
        Get
            Return Me._address
        End Get
    End Property

    Public ReadOnly Property HasFormula As Boolean Implements IRange.HasFormula
        Get
            If _nativeRange Is Nothing Then Return False
            ' A range with and without formulas gives DBNull: some cell holds one.
            Dim formulaState As Object = _nativeRange.HasFormula
            If TypeOf formulaState Is System.DBNull Then Return True
            Return CBool(formulaState)
        End Get
    End Property

    ''' <summary>
    ''' Reads the name from the Worksheet wrapper, then releases that wrapper before returning the
    ''' string.
    ''' </summary>
    Public ReadOnly Property WorksheetName As String Implements IRange.WorksheetName
        Get
            Dim ws As Microsoft.Office.Interop.Excel.Worksheet = _nativeRange.Worksheet
            Dim name As String = ws.Name
            System.Runtime.InteropServices.Marshal.ReleaseComObject(ws)
            Return name
        End Get
    End Property


    ''' <summary>
    ''' Checks that a sheet name is given and that both indexes are at least 1. It then takes row
    ''' rowIndex of the sheet and column columnIndex within that row, so (3, 2) yields B3.
    ''' </summary>
    Friend Shared Function Create(parent As Workbook, worksheetName As String, rowIndex As Integer, columnIndex As Integer) As SingleCellRange
        If String.IsNullOrEmpty(worksheetName) Then Throw New ArgumentException("worksheetName is not defined.")
        If rowIndex <= 0 Then Throw New ArgumentException("Row incex should be greater than zero.")
        If columnIndex <= 0 Then Throw New ArgumentException("Column index should be greater than zero.")

        Dim result As SingleCellRange

        With parent.NativeWorkbook
            Using New ExcelHelper
                Try
                    Dim wss As Microsoft.Office.Interop.Excel.Sheets = .Worksheets
                    Dim ws As Microsoft.Office.Interop.Excel.Worksheet = DirectCast(wss.Item(worksheetName), Microsoft.Office.Interop.Excel.Worksheet)
                    Dim r1 As Microsoft.Office.Interop.Excel.Range = ws.Rows
                    Dim r2 As Microsoft.Office.Interop.Excel.Range = r1.Item(rowIndex)
                    Dim r2Cells As Microsoft.Office.Interop.Excel.Range = r2.Cells
                    Dim cell As Microsoft.Office.Interop.Excel.Range = r2Cells.Item(1, columnIndex)
                    ' The intermediate cells, row, rows, sheet and sheets wrappers are released
                    ' once the cell is in hand. The cell itself is kept because it becomes the
                    ' presenter's native range.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(r2Cells)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(r2)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(r1)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ws)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(wss)
                    result = New SingleCellRange(parent, cell.Address, cell)
                Catch com As System.Runtime.InteropServices.COMException
                    Select Case com.ErrorCode
                        Case &H8002000B 'Worksheet was not found
                            Throw New WorksheetNotFoundException(String.Format("Worksheet {0} was not found.", worksheetName), worksheetName)
                        Case -2147023174 'The RPC server is unavailable.
                            Throw New ConnectionLostException("Connection to Excel is lost.", com)
                        Case Else
                            Throw
                    End Select
                End Try

            End Using 'End Excel helper
        End With

        Return result
    End Function

    ''' <summary>
    ''' Builds the rectangle from its top-left cell and the two counts. Example: start (2, 3) with 4
    ''' rows and 2 columns gives last cell (5, 4), which is the block C2:D5.
    ''' </summary>
    Friend Shared Function CreateMultiRange(parent As Workbook, sheetName As String, startRowIndex As Integer, startColumnIndex As Integer, rowCount As Integer, columnCount As Integer) As MultiCellRange

        Dim nativeRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim nativeWorkbook As Microsoft.Office.Interop.Excel.Workbook = parent.NativeWorkbook
        Dim result As MultiCellRange = Nothing

        Using New ExcelHelper
            Try
                Dim wss As Microsoft.Office.Interop.Excel.Sheets = nativeWorkbook.Worksheets
                Dim nativeWorksheet As Microsoft.Office.Interop.Excel.Worksheet = wss.Item(sheetName)

                ' The inner Try maps only the Range-property failure. A RangeNotFoundException is
                ' not a COMException, so it passes straight out. Any other COM error rethrown here
                ' reaches the outer Catch, which can still turn a lost connection into
                ' ConnectionLostException.
                Try
                    Dim cells As Microsoft.Office.Interop.Excel.Range = nativeWorksheet.Cells
                    Dim firstCell As Microsoft.Office.Interop.Excel.Range = cells(startRowIndex, startColumnIndex)
                    Dim lastCell As Microsoft.Office.Interop.Excel.Range = cells(startRowIndex + rowCount - 1, startColumnIndex + columnCount - 1)
                    nativeRange = nativeWorksheet.Range(firstCell, lastCell)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(firstCell)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(lastCell)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(cells)
                    result = New MultiCellRange(parent, String.Empty, nativeRange)
                Catch com As System.Runtime.InteropServices.COMException
                    Select Case com.ErrorCode
                        Case -2146827284 ' Unable to get the Range property of the Worksheet class
                            Throw New RangeNotFoundException("Multi range not found on sheet: " & sheetName, "")
                        Case Else
                            Throw
                    End Select
                End Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(nativeWorksheet)
                System.Runtime.InteropServices.Marshal.ReleaseComObject(wss)
            Catch com As System.Runtime.InteropServices.COMException
                Select Case com.ErrorCode
                    Case &H8002000B 'Worksheet was not found
                        Throw New WorksheetNotFoundException(String.Format("Worksheet {0} was not found.", sheetName), sheetName)
                    Case -2147023174 'The RPC server is unavailable.
                        Throw New ConnectionLostException("Connection to Excel is lost.", com)
                    Case Else
                        Throw
                End Select
            End Try
        End Using

        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing for an empty address. Text containing an exclamation mark is split into
    ''' sheet and cell reference; any other text is looked up as a workbook name. Example:
    ''' Sheet1!A1:B3 gives a ListRange, Sheet1!B2 gives a SingleCellRange, and a name referring to
    ''' more than one cell gives a ListRange.
    ''' </summary>
    Friend Shared Function Create(parent As Workbook, address As String, transpose As Boolean) As RangePresenter
        If String.IsNullOrEmpty(address) Then Return Nothing

        If address.Contains("!") Then
            Dim part() As String = address.Split("!"c)

            Dim sheetName As String = part(0)
            Dim rangeAddress As String = part(1)

            Dim range As Microsoft.Office.Interop.Excel.Range = Nothing
            With parent.NativeWorkbook
                Using New ExcelHelper
                    Try
                        Dim ws = DirectCast(.Worksheets(sheetName), Microsoft.Office.Interop.Excel.Worksheet)
                        If ws IsNot Nothing Then
                            Try
                                range = ws.Range(rangeAddress)
                            Catch com As System.Runtime.InteropServices.COMException
                                Select Case com.ErrorCode
                                    Case -2146827284 'Unable to get the Range property of the Worksheet class
                                        ' This RangeNotFoundException is not a COMException, so
                                        ' the outer Catch below lets it through unchanged.
                                        Throw New RangeNotFoundException(String.Format("Range {0} was not found in sheet {1}", rangeAddress, sheetName), rangeAddress)
                                    Case Else
                                        Throw
                                End Select
                            End Try
                        End If
                    Catch com As System.Runtime.InteropServices.COMException
                        Select Case com.ErrorCode
                            Case &H8002000B 'Worksheet was not found
                                Throw New WorksheetNotFoundException(String.Format("Worksheet {0} was not found.", sheetName), sheetName)
                            Case -2147023174 'The RPC server is unavailable.
                                Throw New ConnectionLostException("Connection to Excel is lost.", com)
                            Case Else
                                Throw
                        End Select
                    End Try
                End Using
            End With

            If range Is Nothing Then
                Return Nothing
            Else
                ' Here the presenter kind follows the text, not the cell count. Any colon makes a
                ' ListRange, so Sheet1!A1:A1 becomes a ListRange of one cell, whereas the name
                ' branch below decides by Cells.Count.
                If rangeAddress.Contains(":") Then
                    Return New ListRange(parent, rangeAddress, range, transpose)
                Else
                    Return New SingleCellRange(parent, address, range)
                End If
            End If
        Else
            Using New ExcelHelper
                Try
                    Dim name = parent.NativeWorkbook.Names.Item(address)
                    If name Is Nothing Then Return Nothing
                    Dim range As Microsoft.Office.Interop.Excel.Range = name.RefersToRange
                    If range.Cells.Count > 1 Then
                        Return New ListRange(parent, address, range, transpose)
                    Else
                        Return New SingleCellRange(parent, address, range)
                    End If

                Catch com As System.Runtime.InteropServices.COMException
                    Select Case com.ErrorCode
                        Case -2147023174 'The RPC server is unavailable
                            Throw New ConnectionLostException("Connection to Excel is lost.", com)
                        Case -2146827284 'Method 'Item' of object 'Names' failed
                            Throw New RangeNotFoundException(String.Format("Named Range {0} was not found.", address), address)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        End If

    End Function

#Region "Implements IRange"
    ''' <summary>
    ''' Clears by assigning Nothing to the whole range's Value. Subclasses may replace this, as
    ''' MultiCellRange does with the native ClearContents.
    ''' </summary>
    Public Overridable Sub ClearContents() Implements IRange.ClearContents
        NativeRange.Value = Nothing
    End Sub

    ''' <summary>
    ''' Base disposal runs first. The parent is then told this presenter is going while the fields
    ''' are still set, and only after that is the native range released and both references dropped.
    ''' Afterwards NativeRange returns Nothing.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)

        _parent.NotifyDisposed(Me)

        If _nativeRange IsNot Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(_nativeRange)
        End If
        _nativeRange = Nothing
        _parent = Nothing
    End Sub

#Region "Navigation"


    ''' <summary>
    ''' Moves the whole range one step with Offset, keeping its size. B2:B4 moved Down gives B3:B5,
    ''' returned as a non-transposed ListRange, while a single cell stays a SingleCellRange. Up from
    ''' row 1 and Left from column 1 return Nothing.
    ''' </summary>
    Public Function GetNextRange(direction As Interfaces.AutomateWorks.Direction) As IRange Implements IRange.GetNextRange
        Dim nextRange As Microsoft.Office.Interop.Excel.Range = Nothing

        Select Case direction
            Case Interfaces.AutomateWorks.Direction.Up
                If Me._nativeRange.Row > 1 Then nextRange = Me._nativeRange.Offset(-1)
            Case Interfaces.AutomateWorks.Direction.Down
                nextRange = Me._nativeRange.Offset(1)
            Case Interfaces.AutomateWorks.Direction.Left
                If Me._nativeRange.Column > 1 Then nextRange = Me._nativeRange.Offset(0, -1)
            Case Interfaces.AutomateWorks.Direction.Right
                nextRange = Me._nativeRange.Offset(0, 1)
        End Select

        If nextRange Is Nothing Then
            Return Nothing
        Else
            If nextRange.CellsCount = 1 Then
                Return New SingleCellRange(Me._parent, nextRange.Address, nextRange)
            Else
                Return New ListRange(Me._parent, nextRange.Address, nextRange, False)
            End If
        End If
    End Function

    ''' <summary>
    ''' Jumps with Range.End, as Ctrl plus an arrow key does in Excel, then steps one cell past the
    ''' landing cell if it holds a value. Example: with values in A1:A5, Down from A1 lands on A5,
    ''' which is filled, so the result is A6. Up or Left from a filled first row or column returns
    ''' Nothing.
    ''' </summary>
    Public Function GetNextEmptyRange(direction As Interfaces.AutomateWorks.Direction) As IRange Implements IRange.GetNextEmptyRange
        Dim nextRange As Microsoft.Office.Interop.Excel.Range = Nothing

        Select Case direction
            Case Interfaces.AutomateWorks.Direction.Up
                nextRange = Me._nativeRange.End(Microsoft.Office.Interop.Excel.XlDirection.xlUp)
                If nextRange.Value IsNot Nothing Then nextRange = If(nextRange.Row > 1, nextRange.Offset(-1), Nothing)
            Case Interfaces.AutomateWorks.Direction.Down
                nextRange = Me._nativeRange.End(Microsoft.Office.Interop.Excel.XlDirection.xlDown)
                If nextRange.Value IsNot Nothing Then nextRange = nextRange.Offset(1)
            Case Interfaces.AutomateWorks.Direction.Left
                nextRange = Me._nativeRange.End(Microsoft.Office.Interop.Excel.XlDirection.xlToLeft)
                If nextRange.Value IsNot Nothing Then nextRange = If(nextRange.Column > 1, nextRange.Offset(0, -1), Nothing)
            Case Interfaces.AutomateWorks.Direction.Right
                nextRange = Me._nativeRange.End(Microsoft.Office.Interop.Excel.XlDirection.xlToRight)
                If nextRange.Value IsNot Nothing Then nextRange = nextRange.Offset(0, 1)
        End Select

        If nextRange Is Nothing Then
            Return Nothing
        Else
            If nextRange.CellsCount = 1 Then
                Return New SingleCellRange(Me._parent, nextRange.Address, nextRange)
            Else
                Return New ListRange(Me._parent, nextRange.Address, nextRange, False)
            End If
        End If

    End Function

    ''' <summary>
    ''' The sheet-qualified address is taken before Insert because inserting shifts the existing
    ''' cells, and this wrapped range with them, away from that position. The address is then
    ''' resolved again through the parent, giving a presenter over the newly inserted cells.
    ''' </summary>
    Public Function Insert() As IRange Implements IRange.Insert
        Dim address As String = String.Format("{0}!{1}", DirectCast(_nativeRange.Worksheet, Microsoft.Office.Interop.Excel._Worksheet).Name, _nativeRange.Address)
        _nativeRange.Insert()
        Return _parent.GetRange(address, False)
    End Function

#End Region

#End Region

#Region "Update values"
    ''' <summary>
    ''' Passes each cell's address, row, column and current value to the callback and writes the
    ''' returned value back into that cell. Cancellation is checked before each cell, so cells
    ''' already written keep their new values when the loop stops.
    ''' </summary>
    Public Sub UpdateCells(callback As IRange.UpdateCellCallback, token As System.Threading.CancellationToken) Implements IRange.UpdateCells
        For Each cell As Microsoft.Office.Interop.Excel.Range In NativeRange.Cells
            If token.IsCancellationRequested Then Return

            cell.Value = callback.Invoke(cell.Address, cell.Row, cell.Column, cell.Value)
        Next
    End Sub
#End Region

#Region "Activate"
    ''' <summary>
    ''' Activates the workbook and then the worksheet before selecting, since Excel's Range.Select
    ''' works only on the active sheet. Nothing happens when no native range is held.
    ''' </summary>
    Public Sub [Select]() Implements IRange.[Select]

        If Me._nativeRange IsNot Nothing Then
            DirectCast(Me._parent.NativeWorkbook, Microsoft.Office.Interop.Excel._Workbook).Activate()
            DirectCast(Me._nativeRange.Worksheet, Microsoft.Office.Interop.Excel._Worksheet).Activate()
            Me._nativeRange.Select()
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Tells whether a single native cell falls within this presenter's range. ListRange checks
    ''' bounds; MultiCellRange always answers False.
    ''' </summary>
    Friend MustOverride Function Contains(range As Microsoft.Office.Interop.Excel.Range) As Boolean

    ''' <summary>
    ''' Hooks each subclass fills in to report Value changes and recalculation. ListRange raises
    ''' PropertyChanged from them, while MultiCellRange leaves them empty.
    ''' </summary>
    Protected MustOverride Sub NotifyValueUpdated() Implements IRange.NotifyValueUpdated

    Protected MustOverride Sub NotifyCalculated() Implements IRange.NotifyCalculated
End Class
