Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices

Friend Module ExcelExtensions

    'As the use of generated comObjects without releasing the resources, they trigger the excel processes to be open.
    'A generic way to release the resource is to use unsing statement to intercept the exceptions and used the finally to release it once the operation is completed
    <Runtime.CompilerServices.Extension()>
    Public Sub UsingRange(sheet As Excel.Worksheet, rangeNameOrAddress As String, callback As Action(Of Excel.Range))
        Dim r As Excel.Range = sheet.Range(rangeNameOrAddress)
        Try
            callback(r)
        Finally
            Marshal.ReleaseComObject(r) : r = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingColumns(sheet As Excel.Worksheet, rangeNameOrAddress As String, callback As Action(Of Excel.Range))
        Dim rColumns As Excel.Range = sheet.Columns
        Dim r As Excel.Range = rColumns.Range(rangeNameOrAddress)

        Try
            callback(r)
        Finally
            Marshal.ReleaseComObject(r) : r = Nothing
            Marshal.ReleaseComObject(rColumns) : rColumns = Nothing
        End Try

    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingInterior(r As Excel.Range, callback As Action(Of Excel.Interior))
        Dim i As Excel.Interior = r.Interior

        Try
            callback(i)
        Finally
            Marshal.ReleaseComObject(i) : i = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingStyle(r As Excel.Range, callback As Action(Of Excel.Style))
        Dim style As Excel.Style = r.Style
        Try
            callback(style)
        Finally
            Marshal.ReleaseComObject(style) : style = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingFont(r As Excel.Range, callback As Action(Of Excel.Font))
        Dim font As Excel.Font = r.Font
        Try
            callback(font)
        Finally
            Marshal.ReleaseComObject(font) : font = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingBorder(r As Excel.Range, whichOne As Excel.XlBordersIndex, callback As Action(Of Excel.Border))
        Dim borders As Excel.Borders = r.Borders
        Dim border As Excel.Border = borders(whichOne)

        Try
            callback(border)
        Finally
            Marshal.ReleaseComObject(border) : border = Nothing
            Marshal.ReleaseComObject(borders) : borders = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingName(r As Excel.Range, callback As Action(Of Excel.Name))
        Dim _name As Excel.Name = r.Name
        Try
            callback(_name)
        Finally
            Marshal.ReleaseComObject(_name) : _name = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function AreasCount(r As Excel.Range) As Integer
        Dim areas As Excel.Areas = r.Areas
        Try
            Return areas.Count
        Finally
            Marshal.ReleaseComObject(areas) : areas = Nothing
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function RowsCount(r As Excel.Range) As Integer
        Dim rows As Excel.Range = r.Rows
        Try
            Return rows.Count
        Finally
            Marshal.ReleaseComObject(rows) : rows = Nothing
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ColumnsCount(r As Excel.Range) As Integer
        Dim columns As Excel.Range = r.Columns
        Try
            Return columns.Count
        Finally
            Marshal.ReleaseComObject(columns) : columns = Nothing
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function CellsCount(r As Excel.Range) As Integer
        Dim cells As Excel.Range = r.Cells
        Try
            Return cells.Count
        Finally
            Marshal.ReleaseComObject(cells) : cells = Nothing
        End Try
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingArea(r As Excel.Range, index As Integer, callback As Action(Of Excel.Range))
        Dim areas As Excel.Areas = r.Areas
        Try
            If areas.Count >= index Then
                Dim area As Excel.Range = areas(index)
                Try
                    callback(area)
                Finally
                    Runtime.InteropServices.Marshal.ReleaseComObject(area) : area = Nothing
                End Try
            End If
        Finally
            Runtime.InteropServices.Marshal.ReleaseComObject(areas) : areas = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingWorksheet(r As Excel.Range, callback As Action(Of Excel.Worksheet))
        Dim sheetRef As Excel.Worksheet = r.Worksheet

        Try
            callback(sheetRef)
        Finally
            Runtime.InteropServices.Marshal.ReleaseComObject(sheetRef) : sheetRef = Nothing
        End Try
    End Sub


    <Runtime.CompilerServices.Extension()>
    Public Sub UsingRow(sheet As Excel.Worksheet, rangeNameOrAddress As String, callback As Action(Of Excel.Range))
        Dim rRows As Excel.Range = sheet.Rows
        Dim r As Excel.Range = rRows.Range(rangeNameOrAddress)
        Try
            callback(r)
        Finally
            Marshal.ReleaseComObject(r) : r = Nothing
            Marshal.ReleaseComObject(rRows) : rRows = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Dim x As Excel.Worksheet
    ''' wb.AddWorksheet("x", Sub(__x__) x = __x__)
    ''' </summary>
    ''' <param name="workbook"></param>
    ''' <param name="sheetName"></param>
    ''' <param name="callback"></param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()>
    Public Sub AddWorksheet(workbook As Excel.Workbook, sheetName As String, callback As Action(Of Excel.Worksheet), Optional before As Excel.Worksheet = Nothing, Optional after As Excel.Worksheet = Nothing)
        Dim sheets As Excel.Sheets = workbook.Worksheets

        Dim temp As Excel.Worksheet
        If Object.ReferenceEquals(before, Nothing) Then
            If Object.ReferenceEquals(after, Nothing) Then
                temp = sheets.Add()
            Else
                temp = sheets.Add(After:=after)
            End If
        Else
            temp = sheets.Add(Before:=before)
        End If

        Try
            temp.Name = sheetName

            callback(temp)
        Finally
            Marshal.ReleaseComObject(temp) : temp = Nothing
            Marshal.ReleaseComObject(sheets) : sheets = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingActiveWorkbook(excel As Excel.Application, callback As Action(Of Excel.Workbook))
        Dim workbook As Excel.Workbook = excel.ActiveWorkbook
        If Not Object.ReferenceEquals(workbook, Nothing) Then
            Try
                callback(workbook)
            Finally
                Runtime.InteropServices.Marshal.ReleaseComObject(workbook) : workbook = Nothing
            End Try
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingActiveWorksheet(wb As Excel.Workbook, callback As Action(Of Excel.Worksheet))
        Dim sheet As Excel.Worksheet = TryCast(wb.ActiveSheet, Excel.Worksheet)
        If Not Object.ReferenceEquals(sheet, Nothing) Then
            Try
                callback(sheet)
            Finally
                Runtime.InteropServices.Marshal.ReleaseComObject(sheet)
                sheet = Nothing
            End Try
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingSelection(excel As Excel.Application, callback As Action(Of Excel.Range))
        Dim selection As Object = excel.Selection
        If Not Object.ReferenceEquals(selection, Nothing) Then
            Try
                Dim range As Excel.Range = TryCast(selection, Excel.Range)
                If Not Object.ReferenceEquals(range, Nothing) Then
                    Try
                        callback(range)
                    Finally
                        Marshal.ReleaseComObject(range) : range = Nothing
                    End Try
                End If
            Finally
                Marshal.ReleaseComObject(selection) : selection = Nothing
            End Try
        End If
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub ForEachWorksheet(workbook As Excel.Workbook, callback As Func(Of Excel.Worksheet, Boolean))
        Dim sheets As Excel.Sheets = workbook.Worksheets

        Try
            For Each sheet As Excel.Worksheet In sheets
                Try
                    If Not callback(sheet) Then
                        Exit For
                    End If
                Finally
                    Runtime.InteropServices.Marshal.ReleaseComObject(sheet) : sheet = Nothing
                End Try
            Next
        Finally
            Marshal.ReleaseComObject(sheets)
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingWorksheet(workbook As Excel.Workbook, sheetName As String, callback As Action(Of Excel.Worksheet))
        Dim sheets As Excel.Sheets = workbook.Worksheets
        Try
            Dim sheet As Excel.Worksheet = sheets(sheetName)

            Try
                callback(sheet)
            Finally
                Marshal.ReleaseComObject(sheet) : sheet = Nothing
            End Try
        Finally
            Marshal.ReleaseComObject(sheets) : sheets = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Sub UsingWorksheet(workbook As Excel.Workbook, sheetIndex As Integer, callback As Action(Of Excel.Worksheet))
        Dim sheets As Excel.Sheets = workbook.Worksheets
        Try
            Dim sheet As Excel.Worksheet = sheets(sheetIndex)

            Try
                callback(sheet)
            Finally
                Marshal.ReleaseComObject(sheet) : sheet = Nothing
            End Try
        Finally
            Marshal.ReleaseComObject(sheets) : sheets = Nothing
        End Try
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function WorksheetCount(workbook As Excel.Workbook) As Integer
        Dim sheets As Excel.Sheets = workbook.Worksheets
        Try
            Return sheets.Count
        Finally
            Marshal.ReleaseComObject(sheets) : sheets = Nothing
        End Try
    End Function

End Module
