' Extension helpers that wrap Excel interop access so that each intermediate COM object they fetch
' is released with Marshal.ReleaseComObject in a Finally, even when the callback throws. The
' fetched object is handed out only inside the callback and must not be kept afterwards, because
' its wrapper has been released. Where a helper fetches a parent collection and then a child
' (Columns then a range, Borders then a Border, Worksheets then a sheet), the child is released
' before the parent. The object the helper is called on (sheet, range, workbook or application) is
' never released here and stays owned by the caller. The count helpers fetch a collection, read
' Count and release the collection before returning.
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.Logging
Imports System.Runtime.InteropServices
Module ExcelExtensions
    ''' <summary>
    ''' Resolves a defined name or an A1 address such as "A1:B3" on this sheet. If the name is
    ''' unknown, the Range call throws before the Try, so the callback is not run.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingRange(sheet As Excel.Worksheet, rangeNameOrAddress As String, callback As Action(Of Excel.Range))
        Dim r = sheet.Range(rangeNameOrAddress) '.Net must do something stupid

        Try
            callback(DirectCast(r, Excel.Range))
        Finally
            ' Runs after the callback, whether it returned or threw.
            Marshal.ReleaseComObject(r)
            r = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the address through the sheet's Columns collection instead of the sheet itself;
    ''' both the resulting range and the Columns object are released, range first.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingColumns(sheet As Excel.Worksheet, rangeNameOrAddress As String, callback As Action(Of Excel.Range))
        Dim columns = sheet.Columns
        Dim col = columns.Range(rangeNameOrAddress) '.Net must do something stupid

        Try
            callback(DirectCast(col, Excel.Range))
        Finally
            Marshal.ReleaseComObject(col)
            col = Nothing
            Marshal.ReleaseComObject(columns)
            columns = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The Interior is fetched once, passed to the callback and released afterwards; the range
    ''' itself is untouched.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingInterior(r As Excel.Range, callback As Action(Of Excel.Interior))
        Dim interi = (r.Interior)

        Try
            callback(interi)
        Finally
            Marshal.ReleaseComObject(interi)
            interi = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Range.Style comes back as Object, so it is cast before being passed on.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingStyle(r As Excel.Range, callback As Action(Of Excel.Style))
        Dim sty = DirectCast(r.Style, Excel.Style)

        Try
            callback(sty)
        Finally
            Marshal.ReleaseComObject(sty)
            sty = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingFont(r As Excel.Range, callback As Action(Of Excel.Font))
        Dim font As Excel.Font = r.Font

        Try
            callback(font)
        Finally
            Marshal.ReleaseComObject(font)
            font = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Borders is fetched once and indexed by whichOne, for example xlEdgeBottom; the single Border
    ''' is released before the Borders collection.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingBorder(r As Excel.Range, whichOne As Excel.XlBordersIndex, callback As Action(Of Excel.Border))
        Dim borders = r.Borders
        Dim bor As Excel.Border = borders(whichOne)

        Try
            callback(bor)
        Finally
            Marshal.ReleaseComObject(bor)
            bor = Nothing
            Marshal.ReleaseComObject(borders)
            borders = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Range.Name comes back as Object and is cast to Excel.Name before the callback sees it.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingName(r As Excel.Range, callback As Action(Of Excel.Name))
        Dim excelName As Excel.Name = DirectCast(r.Name, Excel.Name)

        Try
            callback(excelName)
        Finally
            Marshal.ReleaseComObject(excelName)
            excelName = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Counts the separate blocks of a range: "A1:B2" gives 1 and "A1:B2,D4" gives 2.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function AreasCount(r As Excel.Range) As Integer
        Dim areas = r.Areas
        Dim c As Integer

        Try
            ' Count is read inside the Try, so the Areas object is released even if reading it
            ' fails.
            c = areas.Count
        Finally
            Marshal.ReleaseComObject(areas)
            areas = Nothing
        End Try

        Return c
    End Function

    ''' <summary>
    ''' For "A1:C4" this reads Rows.Count, which gives 4; ColumnsCount gives 3 for the same range.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function RowsCount(r As Excel.Range) As Integer
        Dim rows = r.Rows
        Dim result As Integer

        Try
            result = rows.Count
        Finally
            Marshal.ReleaseComObject(rows)
            rows = Nothing
        End Try

        Return result
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ColumnsCount(r As Excel.Range) As Integer
        Dim cols = r.Columns
        Dim result As Integer

        Try
            result = cols.Count
        Finally
            Marshal.ReleaseComObject(cols)
            cols = Nothing
        End Try

        Return result
    End Function

    ''' <summary>
    ''' For "A1:C4" the Cells collection counts 4 rows times 3 columns, which gives 12.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function CellsCount(r As Excel.Range) As Integer
        Dim cells = r.Cells
        Dim result As Integer

        Try
            result = cells.Count
        Finally
            Marshal.ReleaseComObject(cells)
            cells = Nothing
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The index is 1-based, as in Excel's Areas collection. Only an index above Count is screened:
    ''' with 2 areas and index 3 the callback is simply not called.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingArea(r As Excel.Range, index As Integer, callback As Action(Of Excel.Range))
        Dim areas = r.Areas

        Try
            If areas.Count < index Then
                Exit Sub
            End If

            ' The area is released in the inner Finally, and the Areas collection afterwards in
            ' the outer one.
            Dim area As Excel.Range = areas(index)

            Try
                callback(area)
            Finally
                Marshal.ReleaseComObject(area)
                area = Nothing
            End Try
        Finally
            Marshal.ReleaseComObject(areas)
            areas = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Hands the callback the worksheet that owns the range, then releases that worksheet
    ''' reference.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingWorksheet(r As Excel.Range, callback As Action(Of Excel.Worksheet))
        Dim worksheet = r.Worksheet

        Try
            callback(worksheet)
        Finally
            Marshal.ReleaseComObject(worksheet)
            worksheet = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Works like UsingColumns but resolves the address through the sheet's Rows collection.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingRow(sheet As Excel.Worksheet, rangeNameOrAddress As String, callback As Action(Of Excel.Range))
        Dim row = sheet.Rows
        Dim r = row.Range(rangeNameOrAddress) '.Net must do something stupid

        Try
            callback(DirectCast(r, Excel.Range))
        Finally
            Marshal.ReleaseComObject(r)
            r = Nothing
            Marshal.ReleaseComObject(row)
            row = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds worksheet to workbook
    ''' </summary>
    ''' <param name="workbook">workbook to add worksheet to</param>
    ''' <param name="callback">do whatever you want to work with added worksheet</param>
    ''' <param name="sheetName">New worksheet name</param>
    ''' <param name="before">New sheet is inserted before this sheet</param>
    ''' <param name="after">New sheet is inserted after this sheet</param>
    ''' <remarks>
    ''' If neither before or after is specified, the new sheet is added after the last worksheet in the collection.
    ''' If before and after are both specified, an error occurs.
    ''' </remarks>
    <Runtime.CompilerServices.Extension()>
    Public Sub AddWorksheet(workbook As Excel.Workbook, sheetName As String, callback As Action(Of Excel.Worksheet), Optional before As Excel.Worksheet = Nothing, Optional after As Excel.Worksheet = Nothing)
        Dim sheets = workbook.Worksheets
        Dim sheet As Excel.Worksheet

        ' When before is given, after is ignored; after is used only when before is Nothing.
        If before Is Nothing Then
            If after Is Nothing Then
                sheet = sheets.Add()
            Else
                sheet = sheets.Add(after:=after)
            End If
        Else

            sheet = sheets.Add(before)

        End If
        Try
            ' Passing Nothing keeps Excel's default name. If setting the name throws, the Finally
            ' still releases the references, but the added sheet stays in the workbook.
            If sheetName IsNot Nothing Then sheet.Name = sheetName
            callback(sheet)
        Finally
            Marshal.ReleaseComObject(sheet)
            sheet = Nothing

            Marshal.ReleaseComObject(sheets)
            sheets = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' ActiveWorkbook is Nothing when no workbook is open; then the callback is not called.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingActiveWorkbook(excel As Excel.Application, callback As Action(Of Excel.Workbook))
        Dim workbook = excel.ActiveWorkbook
        If workbook IsNot Nothing Then
            Try
                callback(workbook)
            Finally
                Marshal.ReleaseComObject(workbook)
                workbook = Nothing
            End Try
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingActiveWorksheet(wb As Excel.Workbook, callback As Action(Of Excel.Worksheet))
        ' TryCast is used because the active sheet need not be a Worksheet, for example a chart
        ' sheet; in that case the callback is not called.
        Dim worksheet = TryCast(wb.ActiveSheet, Excel.Worksheet)
        If worksheet IsNot Nothing Then
            Try
                callback(worksheet)
            Finally
                Marshal.ReleaseComObject(worksheet)
                worksheet = Nothing
            End Try
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingSelection(excel As Excel.Application, callback As Action(Of Excel.Range))
        ' The selection can be something other than cells, such as a shape. The callback runs only
        ' when it is a Range, and the Range reference is released before the selection reference.
        Dim selection As Object = excel.Selection
        If selection IsNot Nothing Then
            Try
                Dim range = TryCast(selection, Excel.Range)
                If range IsNot Nothing Then
                    Try
                        callback(range)
                    Finally
                        Marshal.ReleaseComObject(range)
                        range = Nothing
                    End Try
                End If
            Finally
                Marshal.ReleaseComObject(selection)
                selection = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Iteration stops as soon as the callback returns False. Exit Sub still runs the inner
    ''' Finally, which releases that last sheet, and then the outer one, which releases the
    ''' collection.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub ForEachWorksheet(workbook As Excel.Workbook, callback As Func(Of Excel.Worksheet, Boolean))
        Dim sheets = workbook.Worksheets
        Try
            For Each sheet As Excel.Worksheet In sheets
                Try
                    If callback(sheet) = False Then Exit Sub
                Finally
                    Marshal.ReleaseComObject(sheet)
                    sheet = Nothing
                End Try
            Next
        Finally
            Marshal.ReleaseComObject(sheets)
        End Try
    End Sub

    ''' <summary>
    ''' Looks the sheet up by name. If the name is unknown the indexer throws, and the outer Finally
    ''' still releases the Worksheets collection.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingWorksheet(workbook As Excel.Workbook, sheetName As String, callback As Action(Of Excel.Worksheet))
        Dim sheets = workbook.Worksheets
        Try
            Dim sheet = DirectCast(sheets(sheetName), Excel.Worksheet) '.Net changes ByRef objects to something stupid. Reported and was answered "By design"

            Try
                callback(sheet)
            Finally
                Marshal.ReleaseComObject(sheet)
                sheet = Nothing
            End Try
        Finally
            Marshal.ReleaseComObject(sheets)
            sheets = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' sheetIndex is 1-based, following Excel's Worksheets collection.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingWorksheet(workbook As Excel.Workbook, sheetIndex As Integer, callback As Action(Of Excel.Worksheet))
        Dim sheets = workbook.Worksheets
        Try
            Dim sheet = DirectCast(sheets(sheetIndex), Excel.Worksheet) '.Net treats ByRef objects stupidly

            Try
                callback(sheet)
            Finally
                Marshal.ReleaseComObject(sheet)
                sheet = Nothing
            End Try
        Finally
            Marshal.ReleaseComObject(sheets)
            sheets = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function WorksheetCount(workbook As Excel.Workbook) As Integer
        Dim sheets = workbook.Worksheets
        Dim result As Integer
        Try
            result = sheets.Count
        Finally
            Marshal.ReleaseComObject(sheets)
            sheets = Nothing
        End Try
        Return result
    End Function


End Module
