' Base for the range presenters. It holds the parent workbook object and the native Excel range,
' builds a sheet-qualified address, and releases the COM range on Dispose. The shared factories
' resolve a sheet-qualified address, a defined name, or row and column indexes into a native
' range. They wrap the result as a SingleCellRange, ListRange or MultiCellRange, mapping known COM
' error codes to ConnectionLostException, WorksheetNotFoundException or RangeNotFoundException.
' Navigation and insertion build new presenters around ranges derived from the current one, while
' subclasses supply Contains and the notification overrides.
Imports SolbeLia.Interfaces.AutomateWorks
Imports Microsoft.Office.Interop.Excel

Friend MustInherit Class RangePresenter
    Inherits ExcelPresenterBase
    Implements IRange

    ''' <summary>
    ''' nativeRange must not be Nothing, because the stored address is built from it.
    ''' </summary>
    Protected Sub New(parent As Workbook, address As String, nativeRange As Range)        
        _parent = parent
        _address = address
        _nativeRange = nativeRange
        ' The address argument is overwritten here. The stored address is the worksheet name, an
        ' exclamation mark, and the range's local address; for example, sheet Data and range A1:B3
        ' give Data!$A$1:$B$3.
        _address = String.Format("{0}!{1}", nativeRange.Worksheet.Name, nativeRange.AddressLocal())        
    End Sub

#Region "Friend properties"

    Friend ReadOnly Property Parent() As Workbook
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>Gets the native range instance encapsulated by the current range object.</summary>
    Friend ReadOnly Property NativeRange() As Range
        Get
            Return _nativeRange
        End Get
    End Property
#End Region

#Region "Interface implementation"
#Region "Properties"
    ''' <summary>Gets the address of the range</summary>
    Public ReadOnly Property Address() As String Implements IRange.Address
        Get
            Return _address
        End Get
    End Property
#End Region

#Region "Methods"

    ''' <summary>Gets a value indicating whether this Range Contains a formula in any cell.</summary>
    ''' <remarks>
    ''' Attempt of accessing the formula of a big multirange can be a time consuming procedure which would block 
    ''' AutomateWorks thread unil done. Therefore, it is important to access HasFormula property instead.
    ''' </remarks>
    Public ReadOnly Property HasFormula() As Boolean Implements IRange.HasFormula
        Get
            If _nativeRange Is Nothing Then
                Return False
            End If
            ' Excel returns a Boolean when all cells agree and DBNull when only some cells contain
            ' formulas. That mixed case is counted as True.
            Dim formulaState As Object = _nativeRange.HasFormula
            If TypeOf formulaState Is System.DBNull Then
                Return True
            End If
            Return CBool(formulaState)
        End Get
    End Property

    Public ReadOnly Property WorksheetName() As String Implements IRange.WorksheetName
        Get
            Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = _nativeRange.Worksheet
            Dim name As String = worksheet.Name
            ' The worksheet wrapper obtained for this read is released right after its name is
            ' taken.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(worksheet)
            Return name
        End Get
    End Property


#End Region
#End Region

#Region "Friend methods"

    ''' <summary>
    ''' Builds a SingleCellRange from 1-based row and column indexes. An empty sheet name and zero
    ''' or negative indexes are rejected before Excel is touched.
    ''' </summary>
    Friend Shared Function Create(parent As Workbook, worksheetName As String, rowIndex As Integer, columnIndex As Integer) As SingleCellRange
        If String.IsNullOrEmpty(worksheetName) Then
            Throw New System.ArgumentException("worksheetName is not defined.")
        End If
        If rowIndex <= 0 Then
            Throw New System.ArgumentException("Row incex should be greater than zero.")
        End If
        If columnIndex <= 0 Then
            Throw New System.ArgumentException("Column index should be greater than zero.")
        End If

        Dim nativeRowRange As Range
        Dim cellRange As Range = Nothing
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook = parent.nativeObject
        Using helper As New ExcelHelper()
            Try
                Dim sheets As Sheets = workbook.Worksheets
                Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = sheets(worksheetName)
                Dim rows As Microsoft.Office.Interop.Excel.Range = worksheet.Rows
                ' The cell is reached through its row: row rowIndex of the sheet, then cell (1,
                ' columnIndex) of that row. For example, row 3 and column 2 give B3.
                nativeRowRange = CType(rows(rowIndex), Range)
                Dim rowCells As Range = nativeRowRange.Cells
                cellRange = CType(rowCells(1, columnIndex), Range)
                ' The row cells, row, rows, worksheet and sheets wrappers are released here. The cell range is kept and
                ' is released by the new presenter on Dispose.
                Runtime.InteropServices.Marshal.ReleaseComObject(rowCells)
                Runtime.InteropServices.Marshal.ReleaseComObject(nativeRowRange)
                Runtime.InteropServices.Marshal.ReleaseComObject(rows)
                Runtime.InteropServices.Marshal.ReleaseComObject(worksheet)
                Runtime.InteropServices.Marshal.ReleaseComObject(sheets)
                ' The address passed here is replaced by the base constructor with the
                ' sheet-qualified local address.
                Return New SingleCellRange(parent, cellRange.Address(), cellRange)
            Catch ex As System.Runtime.InteropServices.COMException
                Select Case (ex.ErrorCode)
                    ' These two error codes are mapped to ConnectionLostException and
                    ' WorksheetNotFoundException; all others are rethrown.
                    Case -2147023174
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case -2147352565
                        Throw New WorksheetNotFoundException(String.Format("Worksheet {0} was not found.", worksheetName), worksheetName)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Builds a MultiCellRange from a 1-based top-left cell and row and column counts. For example,
    ''' start (2, 3) with 4 rows and 2 columns gives corners (2, 3) and (5, 4), which is C2:D5.
    ''' </summary>
    Friend Shared Function CreateMultiRange(parent As Workbook, sheetName As String, startRowIndex As Integer, startColumnIndex As Integer, rowCount As Integer, columnCount As Integer) As MultiCellRange
        Dim range_ As Range = Nothing
        Dim workbook As Microsoft.Office.Interop.Excel.Workbook = parent.nativeObject
        Dim rangePresenter As MultiCellRange = Nothing
        Using helper As New ExcelHelper()
            Try
                Dim sheets As Sheets = workbook.Worksheets
                Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = sheets(sheetName)
                ' The inner handler maps range-building failures to RangeNotFoundException. Since
                ' that is not a COMException, it passes through the outer handler unchanged.
                Try
                    Dim cells As Range = worksheet.Cells
                    Dim firstCell As Range = CType(cells(startRowIndex, startColumnIndex), Range)
                    Dim lastCell As Range = CType(cells(startRowIndex + rowCount - 1, startColumnIndex + columnCount - 1), Range)
                    range_ = worksheet.Range(firstCell, lastCell)
                    Runtime.InteropServices.Marshal.ReleaseComObject(firstCell)
                    Runtime.InteropServices.Marshal.ReleaseComObject(lastCell)
                    Runtime.InteropServices.Marshal.ReleaseComObject(cells)
                    ' An empty address is passed because the base constructor derives the address
                    ' from range_.
                    rangePresenter = New MultiCellRange(parent, String.Empty, range_)
                Catch ex As System.Runtime.InteropServices.COMException
                    Select Case (ex.ErrorCode)
                        Case -2146827284
                            Throw New RangeNotFoundException("Multi range not found on sheet: " & sheetName, "")
                        Case Else
                            Throw
                    End Select
                End Try
                ' The worksheet and sheets wrappers are released only after the range is built;
                ' range_ itself is owned by the new presenter.
                Runtime.InteropServices.Marshal.ReleaseComObject(worksheet)
                Runtime.InteropServices.Marshal.ReleaseComObject(sheets)
            Catch ex As System.Runtime.InteropServices.COMException
                Select Case (ex.ErrorCode)
                    Case -2147023174
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    Case -2147352565
                        Throw New WorksheetNotFoundException(String.Format("Worksheet {0} was not found.", sheetName), sheetName)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
        Return rangePresenter
    End Function

    ''' <summary>
    ''' Resolves an address to a presenter. A Sheet!Range form is looked up on that sheet, and
    ''' anything else is looked up as a workbook defined name. An empty address gives Nothing, as
    ''' does a sheet lookup that yields Nothing.
    ''' </summary>
    Friend Shared Function Create(parent As Workbook, address As String, transpose As Boolean) As RangePresenter        
        If String.IsNullOrEmpty(address) Then
            Return Nothing
        End If
        Dim range_ As Range = Nothing
        If address.Contains("!") Then
            ' Split on the exclamation mark gives the sheet name first and the range address
            ' second. For example, Data!A1:B5 gives sheet Data and address A1:B5.
            Dim components As String() = address.Split("!"c)
            Dim sheetName As String = components(0)
            Dim rangeAddress As String = components(1)
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook = parent.nativeObject
            Using helper As New ExcelHelper()
                Try
                    Dim sheets As Sheets = workbook.Worksheets
                    Dim worksheet As Microsoft.Office.Interop.Excel.Worksheet = sheets(sheetName)
                    If worksheet IsNot Nothing Then
                        Try
                            range_ = worksheet.Range(rangeAddress)
                        Catch ex As System.Runtime.InteropServices.COMException
                            Select Case (ex.ErrorCode)
                                ' This error code becomes RangeNotFoundException, which is not a
                                ' COMException and so leaves the outer handler untouched.
                                Case -2146827284
                                    Throw New RangeNotFoundException(String.Format("Range {0} was not found in sheet {1}", rangeAddress, sheetName), rangeAddress)
                                Case Else
                                    Throw
                            End Select
                        End Try
                    End If
                Catch ex As System.Runtime.InteropServices.COMException
                    Select Case (ex.ErrorCode)
                        Case -2147023174
                            Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                        Case -2147352565
                            Throw New WorksheetNotFoundException(String.Format("Worksheet {0} was not found.", sheetName), sheetName)
                        Case Else
                            Throw
                    End Select
                End Try
            End Using
            If range_ Is Nothing Then
                Return Nothing
            End If
            ' The presenter kind is chosen from the address text. A colon gives a ListRange
            ' (A1:B5); otherwise a SingleCellRange is built (B2).
            If rangeAddress.Contains(":") Then
                Return New ListRange(parent, rangeAddress, range_, transpose)
            End If
            Return New SingleCellRange(parent, address, range_)
        End If

        Using helper As New ExcelHelper()
            Try
                ' Without a sheet prefix, the address is treated as a defined name of the
                ' workbook.
                Dim declarations As Microsoft.Office.Interop.Excel.Names = parent.nativeObject.Names
                Dim name As Microsoft.Office.Interop.Excel.Name = declarations.Item(address)
                If name Is Nothing Then
                    Return Nothing
                End If
                Dim range As Microsoft.Office.Interop.Excel.Range = name.RefersToRange
                ' Here the kind is chosen by cell count instead of address text, so a name
                ' referring to two or more cells becomes a ListRange.
                If range.Cells.Count > 1 Then
                    Return New ListRange(parent, address, range, transpose)
                End If
                Return New SingleCellRange(parent, address, range)
            Catch ex As System.Runtime.InteropServices.COMException
                Select Case (ex.ErrorCode)
                    Case -2147023174
                        Throw New ConnectionLostException("Connection to Excel is lost.", ex)
                    ' This error code is reported as RangeNotFoundException carrying the name that
                    ' was looked up.
                    Case -2146827284
                        Throw New RangeNotFoundException(String.Format("Named Range {0} was not found.", address), address)
                    Case Else
                        Throw
                End Select
            End Try
        End Using
    End Function

#End Region

#Region "Disposable"

    Public Overridable Sub ClearContents()
        ' Base clearing writes Nothing to the whole range; MultiCellRange overrides this with the
        ' native ClearContents.
        NativeRange.Value = Nothing
    End Sub

    ''' <summary>
    ''' The base is disposed first, then the parent is notified, and only then is the native range
    ''' released and both references dropped. Afterwards NativeRange returns Nothing, which the
    ''' subclasses' null checks test for.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _parent.NotifyDisposed(Me)
        If _nativeRange IsNot Nothing Then
            Runtime.InteropServices.Marshal.ReleaseComObject(_nativeRange)
        End If
        _nativeRange = Nothing
        _parent = Nothing
    End Sub
#End Region

#Region "IRange"
    ''' <summary>
    ''' Offset keeps the size of the current range and moves it by one row or column; for example,
    ''' B2:C3 moved Down gives B3:C4. Up at row 1 and Left at column 1 return Nothing, while Down
    ''' and Right carry no bound check here.
    ''' </summary>
    Public Function GetNextRange(direction As Direction) As IRange Implements IRange.GetNextRange
        Dim nextNativeRange As Range = Nothing
        Select Case direction
            Case Direction.Up
                If _nativeRange.Row > 1 Then nextNativeRange = _nativeRange.Offset(-1)
            Case Direction.Down
                nextNativeRange = _nativeRange.Offset(1)
            Case Direction.Left
                If _nativeRange.Column > 1 Then nextNativeRange = _nativeRange.Offset(0, -1)
            Case Direction.Right
                nextNativeRange = _nativeRange.Offset(0, 1)
        End Select

        If nextNativeRange Is Nothing Then
            Return Nothing
        End If

        ' Multi-cell results are wrapped as a non-transposed ListRange, and single cells as a
        ' SingleCellRange.
        If nextNativeRange.CellsCount() = 1 Then
            Return New SingleCellRange(_parent, nextNativeRange.Address(), nextNativeRange)
        Else
            Return New ListRange(_parent, nextNativeRange.Address(), nextNativeRange, False)
        End If
    End Function

    ''' <summary>
    ''' End jumps to the edge of the data block in the given direction; if the cell reached is
    ''' filled, the result steps one cell further. Example: with A1 to A5 filled, starting at A1 and
    ''' moving Down, End reaches A5, which is filled, so A6 is returned. An empty cell reached by
    ''' End is returned as it is.
    ''' </summary>
    Public Function GetNextEmptyRange(direction As Direction) As IRange Implements IRange.GetNextEmptyRange
        Dim nextNativeRange As Range = Nothing
        Select Case direction
            Case Direction.Up
                nextNativeRange = _nativeRange.End(XlDirection.xlUp)
                If Not nextNativeRange.Value() Is Nothing Then
                    ' At the first row there is no cell above, so Nothing is returned; the Left
                    ' case does the same at the first column.
                    nextNativeRange = If(nextNativeRange.Row > 1, nextNativeRange.Offset(-1), Nothing)
                End If
            Case Direction.Down
                nextNativeRange = _nativeRange.End(XlDirection.xlDown)
                If Not nextNativeRange.Value() Is Nothing Then
                    nextNativeRange = nextNativeRange.Offset(1)
                End If
            Case Direction.Left
                nextNativeRange = _nativeRange.End(XlDirection.xlToLeft)
                If Not nextNativeRange.Value() Is Nothing Then
                    nextNativeRange = If(nextNativeRange.Column > 1, nextNativeRange.Offset(0, -1), Nothing)
                End If
            Case Direction.Right
                nextNativeRange = _nativeRange.End(XlDirection.xlToRight)
                If Not nextNativeRange.Value() Is Nothing Then
                    nextNativeRange = nextNativeRange.Offset(0, 1)
                End If
        End Select

        If nextNativeRange Is Nothing Then
            Return Nothing
        End If

        If nextNativeRange.CellsCount() = 1 Then
            Return New SingleCellRange(_parent, nextNativeRange.Address(), nextNativeRange)
        Else
            Return New ListRange(_parent, nextNativeRange.Address(), nextNativeRange, False)
        End If
    End Function

    Public Function Insert() As IRange Implements IRange.Insert
        ' Insert shifts the existing cells, and the range object moves with them. The pre-insert
        ' address is therefore captured first and then resolved through the parent's GetRange,
        ' which targets the cells now at the old position.
        Dim address As String = String.Format("{0}!{1}", _nativeRange.Worksheet.Name, _nativeRange.Address())
        _nativeRange.Insert()
        Return _parent.GetRange(address, False)
    End Function

    Public Sub UpdateCells(callback As IRange.UpdateCellCallback, token As Threading.CancellationToken) Implements IRange.UpdateCells
        ' Each cell's address, row, column and current value are passed to the callback, and its
        ' return value is written back to that cell.
        For Each item As Range In NativeRange.Cells
            ' Cancellation is checked before each cell, so cells already processed keep their new
            ' values when the loop stops early.
            If token.IsCancellationRequested Then
                Return
            End If
            item.Value() = callback.Invoke(item.Address(), item.Row, item.Column, item.Value())
        Next
    End Sub

    Public Sub [Select]() Implements IRange.Select
        If _nativeRange Is Nothing Then
            Return
        End If
        ' The workbook and worksheet are activated first because Excel selects a range only on the
        ' active sheet.
        _parent.nativeObject.Activate()
        _nativeRange.Worksheet.Activate()
        _nativeRange.Select()
    End Sub

#End Region

    ''' <summary>
    ''' Tells whether a single native cell belongs to this presenter; each subclass decides how.
    ''' </summary>
    Friend MustOverride Function Contains(range As Range) As Boolean

#Region "Fields"
    Private _address As String
    Private _parent As Workbook
    ''' <summary>
    ''' Owned by the presenter and released in Dispose.
    ''' </summary>
    Private _nativeRange As Range
#End Region

End Class
