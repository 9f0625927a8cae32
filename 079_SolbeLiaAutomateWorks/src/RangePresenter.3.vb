' Wraps an Excel interop Range and serves as the common base of the single-cell, multi-cell and
' list presenters. The shared Create and CreateMultiRange factories turn a sheet-qualified
' address, a workbook name, or row and column numbers into a native Range. They map known COM
' error codes to the library's own exceptions and pick the subclass by cell count or address
' shape. Instance members move from the wrapped range to the next cell or next empty cell, insert
' cells, write cells through a callback and select the range. On disposal each presenter tells its
' parent workbook and releases the COM reference; subclasses supply Contains and the calculation
' and value notifications.
Imports System.Threading
Imports System.Runtime.InteropServices

Imports Microsoft.Office.Interop.Excel

Imports SolbeLia.Interfaces.AutomateWorks

''' <summary>
''' IRange implementatüon
''' </summary>
Friend MustInherit Class RangePresenter
    Inherits ExcelPresenterBase
    Implements IRange

#Region " Contruction / Destruction "

    ''' <summary>
    ''' New instance of Range class. 
    ''' </summary>
    ''' <param name="parent">Parent Presentator. Usually Workbook presentator is expected.</param>
    ''' <param name="address">workbook level address. Sheetname included.</param>
    ''' <param name="nativeRange">Range Objects. Usually named range.</param>
    Protected Sub New(parent As Workbook, address As String, nativeRange As Range)
        Me._parent = parent
        Me._address = address
        _nativeRange = nativeRange
        ' _address is first set from the argument, then replaced by the worksheet name, "!" and
        ' the range's AddressLocal, so Address always reflects the native range. For example,
        ' B2:C4 on Sheet1 gives "Sheet1!$B$2:$C$4". nativeRange must therefore not be Nothing
        ' here.
        _address = String.Format("{0}!{1}", _nativeRange.Worksheet.Name, _nativeRange.AddressLocal)
    End Sub

#End Region '/Contruction/ Destruction

#Region " Private Variables "
    ''' <summary>
    ''' Workbook presenter that owns this range; it is told on Dispose and is used by Insert to
    ''' resolve ranges by address.
    ''' </summary>
    Private _parent As Workbook
    Private _address As String
    ''' <summary>
    ''' COM Range owned by this presenter. Dispose releases it and sets it to Nothing, after which
    ''' members that use it cannot run.
    ''' </summary>
    Private _nativeRange As Range

#End Region '/Private Variables/


#Region " Implementation Members of Workbook "

    Friend ReadOnly Property Parent As Workbook
        Get
            Return _parent
        End Get
    End Property

    Friend ReadOnly Property NativeRange As Range
        Get
            Return _nativeRange
        End Get
    End Property

    ''' <summary>
    ''' The address of Me
    ''' </summary>
    ''' <returns>The address including Worksheet Name and Cell Addresses.</returns>
    ''' <remarks>
    ''' Formed by Workbook by calling/for the spot <see cref="GetRange"/>
    ''' </remarks>
    Public ReadOnly Property Address As String Implements IRange.Address
        Get
            Return _address
        End Get
    End Property

    Public ReadOnly Property HasFormula As Boolean Implements IRange.HasFormula
        Get
            If _nativeRange Is Nothing Then
                Return False
            End If

            ' A range with and without formulas gives DBNull: some cell holds one.
            Dim l_formulaState As Object = _nativeRange.HasFormula
            If TypeOf l_formulaState Is DBNull Then
                Return True
            End If
            Return CBool(l_formulaState)
        End Get
    End Property

    Public ReadOnly Property WorksheetName As String Implements IRange.WorksheetName
        Get
            ' The Worksheet property hands back its own COM reference, so it is released as soon
            ' as the name has been read.
            Dim l_worksheet = _nativeRange.Worksheet
            Dim l_val = l_worksheet.Name
            Marshal.ReleaseComObject(l_worksheet)
            Return l_val
        End Get
    End Property

#End Region

#Region " Implementation Members of RangePresenters "
    ''' <summary>
    ''' Builds a SingleCellRange from one-based numbers by taking the sheet's row at rowIndex and
    ''' then that row's cell at columnIndex. For example, rowIndex 3 with columnIndex 2 yields B3.
    ''' The arguments are checked before any COM call, so zero or negative numbers throw
    ''' ArgumentException.
    ''' </summary>
    Friend Shared Function Create(parent As Workbook, worksheetName As String, rowIndex As Integer, columnIndex As Integer) As SingleCellRange
        If String.IsNullOrEmpty(worksheetName) Then
            Throw New ArgumentException("worksheetName is not defined.")
        End If
        If rowIndex <= 0 Then
            Throw New ArgumentException("Row incex should be greater than zero.")
        End If
        If columnIndex <= 0 Then
            Throw New ArgumentException("Column index should be greater than zero.")
        End If

        Dim outerRange As Range = Nothing
        Dim innerRange As Range

        With parent.Native
            Using helper = New ExcelHelper
                Try
                    Dim sheets As Sheets = .Worksheets
                    Dim l_worksheet As Worksheet = sheets(worksheetName)
                    Dim rows As Range = l_worksheet.Rows
                    Dim rangeByRow As Range = rows.Item(rowIndex)
                    Dim l_rowCells As Range = rangeByRow.Cells
                    innerRange = l_rowCells.Item(1, columnIndex)
                    ' The intermediate COM objects are released once the cell is in hand. The cell
                    ' itself is kept, because the new presenter owns it.
                    Marshal.ReleaseComObject(l_rowCells)
                    Marshal.ReleaseComObject(rangeByRow)
                    Marshal.ReleaseComObject(rows)
                    Marshal.ReleaseComObject(l_worksheet)
                    Marshal.ReleaseComObject(sheets)
                    ' innerRange.Address is passed here, but the constructor recomputes the
                    ' sheet-qualified address anyway.
                    Return New SingleCellRange(parent, innerRange.Address, innerRange)
                Catch e As COMException
                    Select Case e.ErrorCode
                        'Connection to Excel is lost.
                        Case -2147023174
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)
                        'The specified worksheet is not found.
                        Case -2147352565
                            Throw New WorksheetNotFoundException($"Worksheet {worksheetName} was not found.", worksheetName)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        End With
    End Function

    ''' <summary>
    ''' Creates a multi cell address from parameters.
    ''' </summary>
    ''' <param name="parent">The addressed workbook</param>
    ''' <param name="sheetName"></param>
    ''' <param name="startRowIndex">One based relative starting row index</param>
    ''' <param name="startColumnIndex">One based relative starting column index</param>
    ''' <param name="rowCount">relative row count</param>
    ''' <param name="columnCount">relative column count</param>
    ''' <returns>Multi cell address object</returns>
    Friend Shared Function CreateMultiRange(parent As Workbook, sheetName As String, startRowIndex As Integer, startColumnIndex As Integer, rowCount As Integer, columnCount As Integer) As MultiCellRange
        Dim outerRange As Range = Nothing
        Dim multiRange As MultiCellRange
        With parent.Native
            multiRange = Nothing
            Using helper = New ExcelHelper
                Try
                    Dim sheets As Sheets = .Worksheets
                    Dim l_worksheet As Worksheet = sheets(sheetName)
                    ' The inner Try handles only the cell and rectangle lookups, so an invalid
                    ' rectangle becomes RangeNotFoundException. That exception is not a
                    ' COMException, so the outer handler lets it pass unchanged.
                    Try
                        Dim l_cells As Range = l_worksheet.Cells
                        Dim l_first As Range = l_cells(startRowIndex, startColumnIndex)
                        ' The last cell is start plus count minus one in each direction. For
                        ' example, start row 2, column 3 with 4 rows and 2 columns spans C2:D5. A
                        ' count of 1 gives a single row or column.
                        Dim l_last As Range = l_cells(startRowIndex + rowCount - 1, startColumnIndex + columnCount - 1)
                        outerRange = l_worksheet.Range(l_first, l_last)
                        Marshal.ReleaseComObject(l_first)
                        Marshal.ReleaseComObject(l_last)
                        Marshal.ReleaseComObject(l_cells)
                        ' String.Empty is passed as the address; the constructor derives the real
                        ' one from outerRange.
                        multiRange = New MultiCellRange(parent, String.Empty, outerRange)
                    Catch e As COMException
                        Select Case e.ErrorCode
                            'The range is not valid on the sheet.
                            Case -2146827284
                                Throw New RangeNotFoundException("Multi range not found on sheet: " & sheetName, "")

                            Case Else
                                Throw
                        End Select
                    End Try
                    Marshal.ReleaseComObject(l_worksheet)
                    Marshal.ReleaseComObject(sheets)

                Catch e As COMException
                    Select Case e.ErrorCode

                        'Connection to Excel is lost.
                        Case -2147023174
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)

                        Case -2147352565
                            Throw New WorksheetNotFoundException($"Worksheet {sheetName} was not found.", sheetName)

                        Case Else
                            Throw
                    End Select
                End Try
            End Using
        End With

        Return multiRange
    End Function

    ''' <summary>
    ''' Tries to generate a range presenter from given address. not A1
    ''' </summary>
    ''' <param name="parent">Some parent</param>
    ''' <param name="address">The address</param>
    ''' <returns>IRange if a range cound found by address, for named ranges creates a ListRange.
    ''' or Nothing when range not found in Workbook
    ''' </returns>
    ''' <remarks>
    ''' Use Me for just creating a range from a give address string. For discovering a range us GetRange method.
    ''' </remarks>
    Friend Shared Function Create(parent As Workbook, address As String, transpose As Boolean) As RangePresenter
        If String.IsNullOrEmpty(address) Then
            Return Nothing
        End If

        'address is a range address
        If address.Contains("!") Then
            ' A "!" marks a sheet-qualified address: the text before it is looked up as a
            ' worksheet and the text after it as a range on that sheet. For example,
            ' "Sheet1!A1:B3" gives sheet Sheet1 and range A1:B3. Any text after a second "!" is
            ' ignored.
            Dim l_val = address.Split("!"c)
            Dim workbookName = l_val(0)
            Dim workbookAddress = l_val(1)
            Dim l_range As Range = Nothing
            With parent.Native
                Using helper = New ExcelHelper()
                    Try
                        Dim sheets As Sheets = .Worksheets
                        Dim l_worksheet As Worksheet = sheets(workbookName)
                        If l_worksheet IsNot Nothing Then
                            Try
                                l_range = l_worksheet.Range(workbookAddress)
                            Catch e As COMException
                                Select Case e.ErrorCode
                                    Case -2146827284
                                        Throw New RangeNotFoundException($"Range {workbookAddress} was not found in sheet {workbookName}", workbookAddress)
                                    Case Else
                                        Throw
                                End Select
                            End Try
                        End If

                    Catch e As COMException
                        Select Case e.ErrorCode

                            'Connection to Excel is lost.
                            Case -2147023174
                                Throw New ConnectionLostException("Connection to Excel is lost.", e)

                            Case -2147352565
                                Throw New WorksheetNotFoundException($"Worksheet {workbookName} was not found.", workbookName)

                            Case Else
                                Throw
                        End Select
                    End Try
                End Using
            End With

            If l_range Is Nothing Then
                Return Nothing
            ElseIf workbookAddress.Contains(":") Then
                Return New ListRange(parent, workbookAddress, l_range, transpose)
            Else
                Return New SingleCellRange(parent, address, l_range)
            End If
        Else
            'This is a named range
            Using helper = New ExcelHelper()
                Try
                    ' Without "!", the whole string is looked up as a workbook-level name.
                    Dim l_name As Name = parent.Native.Names.Item(address)

                    If l_name Is Nothing Then
                        Return Nothing
                    End If

                    Dim l_range = l_name.RefersToRange
                    ' Named ranges are split by cell count: more than one cell gives a ListRange
                    ' with the requested transpose flag, and exactly one cell gives a
                    ' SingleCellRange.
                    If l_range.Cells.Count > 1 Then
                        Return New ListRange(parent, address, l_range, transpose)
                    Else
                        Return New SingleCellRange(parent, address, l_range)
                    End If

                Catch e As COMException
                    Select Case e.ErrorCode

                        'Connection to Excel is lost.
                        Case -2147023174
                            Throw New ConnectionLostException("Connection to Excel is lost.", e)

                        Case -2146827284
                            Throw New RangeNotFoundException($"Named Range {address} was not found.", address)

                        Case Else
                            Throw
                    End Select
                End Try
            End Using

        End If

    End Function

    ''' <summary>
    ''' Writing Nothing to Value empties every cell of the range at once. MultiCellRange overrides
    ''' this with Excel's native ClearContents.
    ''' </summary>
    Public Overridable Sub ClearContents()
        NativeRange.Value = Nothing
    End Sub

    ''' <summary>
    ''' Base disposal runs first, then the parent workbook is told so it can drop this presenter,
    ''' then the COM range is released. Both references are set to Nothing afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _parent.NotifyDisposed(Me)
        If _nativeRange IsNot Nothing Then
            Marshal.ReleaseComObject(_nativeRange)
        End If
        _nativeRange = Nothing
        _parent = Nothing
    End Sub


    ''' <summary>
    ''' Offset keeps the size of the wrapped range, so a one-row, three-column block moves as the
    ''' same block. The result becomes a SingleCellRange or a non-transposed ListRange according to
    ''' its cell count.
    ''' </summary>
    Public Function GetNextRange(direction As Direction) As IRange Implements IRange.GetNextRange
        Dim targetRange As Range = Nothing
        Select Case direction
            Case Direction.Up
                ' Up and Left are checked against row and column 1, because a negative offset
                ' beyond the sheet edge raises a COM error in Excel.
                If _nativeRange.Row > 1 Then targetRange = _nativeRange.Offset(-1)
            Case Direction.Down
                targetRange = _nativeRange.Offset(1)
            Case Direction.Left
                If _nativeRange.Column > 1 Then targetRange = _nativeRange.Offset(0, -1)
            Case Direction.Right
                targetRange = _nativeRange.Offset(0, 1)
        End Select

        ' Reached when direction matched no case, or at the sheet's top or left edge.
        If targetRange Is Nothing Then
            Return Nothing
        End If

        If targetRange.CellsCount = 1 Then
            Return New SingleCellRange(_parent, targetRange.Address, targetRange)
        Else
            Return New ListRange(_parent, targetRange.Address, targetRange, False)
        End If

    End Function

    ''' <summary>
    ''' End jumps the way Ctrl plus an arrow key does, to the edge of the filled block or to the
    ''' next filled cell across a gap. If it lands on a filled cell, the cell one step beyond is
    ''' taken. For example, from A1 with A1:A4 filled, Down ends at A4 and returns A5.
    ''' </summary>
    Public Function GetNextEmptyRange(direction As Direction) As IRange Implements IRange.GetNextEmptyRange
        Dim targetRange As Range = Nothing
        Select Case direction
            Case Direction.Up
                targetRange = _nativeRange.End(XlDirection.xlUp)
                If targetRange.Value IsNot Nothing Then
                    ' At row 1 there is no cell above, so the result is Nothing. Column 1 is
                    ' handled the same way for Left.
                    targetRange = If(targetRange.Row > 1, targetRange.Offset(-1), Nothing)
                End If
            Case Direction.Down
                targetRange = _nativeRange.End(XlDirection.xlDown)
                If targetRange.Value IsNot Nothing Then
                    targetRange = targetRange.Offset(1)
                End If
            Case Direction.Left
                targetRange = _nativeRange.End(XlDirection.xlToLeft)
                If targetRange.Value IsNot Nothing Then
                    targetRange = If(targetRange.Column > 1, targetRange.Offset(0, -1), Nothing)
                End If
            Case Direction.Right
                targetRange = _nativeRange.End(XlDirection.xlToRight)
                If targetRange.Value IsNot Nothing Then
                    targetRange = targetRange.Offset(0, 1)
                End If
        End Select

        If targetRange Is Nothing Then
            Return Nothing
        End If

        If targetRange.CellsCount = 1 Then
            Return New SingleCellRange(_parent, targetRange.Address, targetRange)
        Else
            Return New ListRange(_parent, targetRange.Address, targetRange, False)
        End If
    End Function

    Public Function Insert() As IRange Implements IRange.Insert
        ' The address is captured before Insert because the inserted cells take over the original
        ' position. The returned presenter is then resolved at that address through the parent's
        ' GetRange, without transpose.
        Dim calldAddress As String = String.Format("{0}!{1}", _nativeRange.Worksheet.Name, _nativeRange.Address)
        _nativeRange.Insert()
        Return _parent.GetRange(calldAddress, False)
    End Function

    Public Sub UpdateCells(callback As IRange.UpdateCellCallback, token As CancellationToken) Implements IRange.UpdateCells
        For Each rangeToUpdate As Range In NativeRange.Cells

            ' Cancellation is checked before each cell, so the cells already written keep their
            ' new values when the loop stops early.
            If token.IsCancellationRequested = True Then
                Exit For
            End If

            ' The callback gets the cell's address, row, column and current value, and its return
            ' value is written back. A formula cell supplies its computed value, so writing that
            ' value back replaces the formula with a constant.
            rangeToUpdate.Value = callback.Invoke(rangeToUpdate.Address, rangeToUpdate.Row, rangeToUpdate.Column, rangeToUpdate.Value)

        Next
    End Sub

    Public Sub [Select]() Implements IRange.[Select]
        If _nativeRange Is Nothing Then
            Return
        End If
        ' The workbook and then the worksheet are activated first, because Excel's Select only
        ' works on a range of the active sheet.
        _parent.Native.Activate()
        _nativeRange.Worksheet.Activate()
        _nativeRange.Select()
    End Sub


#End Region

End Class
